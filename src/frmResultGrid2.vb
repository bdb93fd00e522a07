' Shows a table of results from the shared array g_rgriddata, whose row 0 holds column captions,
' whose column 0 holds row captions and whose data starts at (1,1), with g_rgridrow and g_rgridcol
' giving the data size. Constructing the form shows it at once, so Load reads those globals and
' g_rgridcaption during New, and they must be filled beforehand. Menu handlers copy the whole grid
' or a selected rectangle to the clipboard as tab-separated text, transpose the table, save the
' array as comma-separated text and print the grid text page by page. set_format rewrites the
' shown text of numeric cells, and closing or disposing the form clears g_frmResultGrid2.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.Drawing.Printing
Imports System.Drawing
Imports System.Math

Friend Class frmResultGrid2
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' Show runs inside the constructor, so Load fires before New returns and uses whatever the
	''' g_rgrid globals hold at that moment.
	''' </summary>
	Sub New()
		MyBase.New()
		
		'この呼び出しは Windows フォーム デザイナで必要です。
		InitializeComponent()
		
		'InitializeComponent() 呼び出しの後で初期化を追加
        Me.Show()
    End Sub

    ''' <summary>
    ''' Lays the grid out again after its shape changes, as after a transpose. It sets each data
    ''' column to width 72, sizes the row headers to their text, returns to single-cell selection
    ''' and stretches the grid over the client area below the menu. Any error jumps to the end and
    ''' leaves the remaining steps undone.
    ''' </summary>
    Public Sub set_grsize(ByVal mode As Integer)

        On Error GoTo gref

        Dim height As Integer
        Dim width As Integer
        Dim a As Integer
        Dim m As Integer
        Dim n As Integer

        width = 72

        For n = 0 To (g_rgridcol - 1)
            grdData.Columns(n).Width = width
        Next n

        ' The column loops run to g_rgridcol - 1, so the grid must already have at least that many
        ' columns when this is called.
        grdData.AutoResizeRowHeadersWidth(DataGridViewRowHeadersWidthSizeMode.AutoSizeToAllHeaders)
        width = grdData.RowHeadersWidth

        a = width
        For n = 0 To (g_rgridcol - 1)
            a = a + grdData.Columns(n).Width
        Next n

        If mode = 0 Then

            height = grdData.ColumnHeadersHeight

            m = grdData.Rows(0).Height

            a = height
            For n = 0 To (g_rgridrow - 1)
                a = a + grdData.Rows(n).Height
            Next n

        End If

        grdData.SelectionMode = DataGridViewSelectionMode.CellSelect
        ' Automatic sort mode would make the ColumnHeaderSelect mode set in grdData_CellClick
        ' throw, so every column is switched to Programmatic, which also stops header clicks from
        ' sorting.
        For n = 0 To grdData.ColumnCount - 1
            grdData.Columns(n).SortMode = DataGridViewColumnSortMode.Programmatic
        Next n

        grdData.Top = MenuStrip1.Height

        grdData.Left = 0

        grdData.Width = Me.ClientRectangle.Width
        grdData.Height = Me.ClientRectangle.Height - MenuStrip1.Height

gref:
    End Sub

    ''' <summary>
    ''' Copies the shared array into the grid and sizes the window to the row count. Array entry (r,
    ''' c) goes to grid cell (column c - 1, row r - 1).
    ''' </summary>
    Private Sub frmResultGrid_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Dim row As Integer
        Dim col As Integer
        Dim height As Integer


        On Error GoTo gref

        Me.Text = g_rgridcaption
        Me.Left = 0
        Me.Top = 300
        Me.Height = 300
        Me.Width = 620

        grdData.ColumnCount = g_rgridcol
        grdData.RowCount = g_rgridrow

        ' The grid stays hidden while it is filled, and the gref label shows it again whether the
        ' fill finishes or fails.
        grdData.Hide()

        For col = 0 To g_rgridcol - 1
            grdData.Columns(col).HeaderCell.Value = g_rgriddata(0, col + 1)
        Next col

        For row = 0 To g_rgridrow - 1

            grdData.Rows(row).HeaderCell.Value = g_rgriddata(row + 1, 0)
            For col = 0 To g_rgridcol - 1
                grdData.Item(col, row).Value = g_rgriddata(row + 1, col + 1)
            Next col
        Next row

        ' The window grows with the rows but is capped: a header of 23, a menu of 24 and five rows
        ' of 22 give 157, so the form becomes 195 high; any total above 262 gives 300.
        height = grdData.ColumnHeadersHeight + MenuStrip1.Height
        For row = 0 To g_rgridrow - 1
            height = height + grdData.Rows(row).Height
        Next row
        If height > 262 Then
            Me.Height = 300
        Else
            Me.Height = height + 38
        End If

        grdData.SelectionMode = DataGridViewSelectionMode.CellSelect
        For col = 0 To grdData.ColumnCount - 1
            grdData.Columns(col).SortMode = DataGridViewColumnSortMode.Programmatic
        Next col

        ' Resize only sizes column 5 when g_loadedit is 1.
        g_loadedit = 1

        Me.Focus()

gref:
        grdData.Show()

    End Sub

    ''' <summary>
    ''' Every resize keeps the grid filling the client area under the menu.
    ''' </summary>
    Private Sub frmResultGrid_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        grdData.Left = 0
        grdData.Top = MenuStrip1.Height
        grdData.Width = Me.ClientRectangle.Width
        grdData.Height = Me.ClientRectangle.Height - MenuStrip1.Height

        Dim width As Integer
        Dim col As Integer
        If g_loadedit = 1 And grdData.ColumnCount > 5 Then

            ' Only a grid with columns 0 to 5, as Load makes it, is sized. Column 5 takes the
            ' remaining width: with row headers of 40, five columns of 72 and a grid 600 wide, it
            ' gets 600 - (400 + 20) = 180.
            width = grdData.RowHeadersWidth

            For col = 0 To 4
                width = width + grdData.Columns(col).Width
            Next col

            grdData.Columns(5).Width = grdData.Width - (width + 20)

        End If

    End Sub

    ''' <summary>
    ''' Puts the whole grid, captions included, on the clipboard as tab-separated lines. The header
    ''' line starts with a tab, so with columns A and B it reads tab A tab B, leaving the first
    ''' field for the row captions below it.
    ''' </summary>
    Public Sub M_E_Acopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Acopy.Click
        Dim row As Integer
        Dim col As Integer
        Dim lurec As String
        Dim urec As String

        g_rowcoldisp = 0

        lurec = ""
        urec = ""

        grdData.Hide()

        For col = 0 To grdData.ColumnCount - 1
            urec = urec & vbTab & CStr(grdData.Columns(col).HeaderCell.Value)
        Next col

        lurec = lurec & urec & vbCrLf

        For row = 0 To grdData.RowCount - 1
            ' Each data line starts with its row caption, then a tab before every cell value.
            urec = grdData.Rows(row).HeaderCell.Value
            For col = 0 To grdData.ColumnCount - 1
                urec = urec & vbTab & CStr(grdData.Item(col, row).Value)

            Next col

            lurec = lurec & urec & vbCrLf

        Next row

        Clipboard.SetDataObject(lurec)

        grdData.Show()
    End Sub
	
	''' <summary>
	''' Copies the rectangle between the first and last selected cells as tab-separated lines, then
	''' moves the current cell to the rectangle's top-left corner.
	''' </summary>
	Public Sub M_E_Copy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Copy.Click
		
        On Error GoTo gref

		' 範囲の絶対座標
		Dim dataEndRowIndex, dataStartRowIndex As Integer
		Dim dataEndColIndex, dataStartColIndex As Integer
		Dim lastIndex As Integer
		
		Dim startX, startY, endX, endY As Integer
        Dim calc_startX As Integer, calc_startY As Integer
		
		Dim value As String
		Dim rowText As String
		
		g_rowcoldisp = 0
		
		lastIndex = grdData.SelectedCells.Count - 1
		
		' Only two entries of SelectedCells are used, and their row and column indices are ordered
		' through smaller and larger.
		dataStartRowIndex = grdData.SelectedCells(lastIndex).RowIndex
		dataEndRowIndex = grdData.SelectedCells(0).RowIndex
		
		dataStartColIndex = grdData.SelectedCells(lastIndex).ColumnIndex
		dataEndColIndex = grdData.SelectedCells(0).ColumnIndex
					
		startY = smaller(dataStartRowIndex, dataEndRowIndex)
		endY = larger(dataStartRowIndex, dataEndRowIndex)
		startX = smaller(dataStartColIndex, dataEndColIndex)
		endX = larger(dataStartColIndex, dataEndColIndex)
		
		value = ""
		
		grdData.Hide()
		
		' Every cell inside the rectangle is copied, selected or not: a last cell at row 4, column
		' 1 and a first at row 2, column 3 give rows 2 to 4 and columns 1 to 3.
		For calc_startY = startY To endY
			rowText = ""
			For calc_startX = startX To endX
				Dim calc_result As String = grdData.Item(calc_startX, calc_startY).Value
				If calc_startX = startX Then
					rowText = calc_result
				Else
					rowText = rowText & vbTab & calc_result
				End If
			Next calc_startX
            value = value & rowText & vbCrLf
		Next calc_startY
		
        Clipboard.SetDataObject(value)

' Reached on success as well as on error, so the grid is always shown again.
gref:
		grdData.Show()
		
		g_rowcoldisp = 1
		
		grdData.CurrentCell = grdData.Item(startX, startY)
		
	End Sub
	
	Public Sub M_E_eXchange_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		M_E_eXchange_Click(eventSender, eventArgs)
	End Sub
	
	''' <summary>
	''' Transposes the table: the array is rewritten as g_rgriddata(c, r) = old (r, c), and the grid
	''' is refilled from its current text.
	''' </summary>
	Public Sub M_E_eXchange_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs)
		
        Dim col As Integer
		Dim ncol, nrow As Integer
		Dim row As Integer, rowtmp(,) As String
		Dim row1(,) As Object
		
		On Error GoTo gref
		
		ncol = g_rgridrow
		col = g_rgridcol
        ReDim row1(ncol, col)
        ReDim rowtmp(ncol, col)

        ' row1 keeps a copy of the raw array, because ReDim below discards g_rgriddata.
        For row = 0 To ncol
            For nrow = 0 To col
                row1(row, nrow) = g_rgriddata(row, nrow)
            Next nrow
        Next row

        grdData.Hide()

        ' rowtmp takes the text the grid shows, not the raw array values, so formatting applied by
        ' set_format survives the swap.
        For nrow = 1 To col
            rowtmp(0, nrow) = grdData.Columns(nrow - 1).HeaderCell.Value
        Next nrow

        For row = 1 To ncol
            rowtmp(row, 0) = grdData.Rows(row - 1).HeaderCell.Value
            For nrow = 1 To col
                rowtmp(row, nrow) = grdData.Item(nrow - 1, row - 1).Value
            Next nrow
        Next row

        ' The row and column counts swap: a 3 by 5 table becomes 5 by 3.
        g_rgridrow = col
        g_rgridcol = ncol
        grdData.RowCount = col
        grdData.ColumnCount = ncol

        ReDim g_rgriddata(col, ncol)
        For row = 0 To ncol
            For nrow = 0 To col
                ' The corner entry (0, 0) is skipped and stays empty after ReDim.
                If row <> 0 Or nrow <> 0 Then
                    g_rgriddata(nrow, row) = row1(row, nrow)
                End If
            Next nrow
        Next row

        ' The old column headers become the row headers, the old row headers the column headers.
        For nrow = 1 To col
            grdData.Rows(nrow - 1).HeaderCell.Value = row1(0, nrow)
        Next nrow

        For row = 1 To ncol
            grdData.Columns(row - 1).HeaderCell.Value = row1(row, 0)
            For nrow = 1 To col
                grdData.Item(row - 1, nrow - 1).Value = rowtmp(row, nrow)
            Next nrow
        Next row

        ' Column widths and the layout are reset for the new column count.
        set_grsize(0)

gref:
		grdData.Show()
	End Sub

    Public Sub M_F_eXit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_F_eXit.Click
        Me.Dispose()
    End Sub

    Private StrPrint As String

    Private Sub M_F_Print_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles M_F_Print.Click


        Try

            PrintDocument1.DefaultPageSettings = PageSetting

            ' StrPrint holds the text still to be printed, and PrintPage consumes it page by page.
            StrPrint = dgv_gridtotext(grdData)

            PrintDialog1.Document = Me.PrintDocument1

            If PrintDialog1.ShowDialog() = Windows.Forms.DialogResult.OK Then
                PrintDocument1.Print()
            Else
                Exit Sub
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Prints as much of StrPrint as fits on one page, keeps the rest for the next page and asks
    ''' for more pages until all of it has been drawn.
    ''' </summary>
    Private Sub PrintDocument1_PrintPage(ByVal sender As System.Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage

        Dim fnt As New Font("ＭＳ ゴシック", 10.5)
        Dim i, sf_len As Integer
        Dim lm As RectangleF
        Dim m As SizeF
        Dim sf As New StringFormat()

        lm = New RectangleF(e.MarginBounds.Left, e.MarginBounds.Top, e.MarginBounds.Width, e.MarginBounds.Height)
        ' The measuring area is one font line shorter than the drawing rectangle, so the
        ' characters counted always fit inside it.
        m = New SizeF(e.MarginBounds.Width, e.MarginBounds.Height - fnt.GetHeight(e.Graphics))

        ' i receives the number of characters that fit in the measuring area.
        e.Graphics.MeasureString(StrPrint, fnt, m, sf, i, sf_len)
        Dim StrPrint_sub As String = StrPrint.Substring(0, i)
        e.Graphics.DrawString(StrPrint_sub, fnt, Brushes.Black, lm, sf)
        If (i < StrPrint.Length) Then
            StrPrint = StrPrint.Substring(i)
            e.HasMorePages = True
        Else
            e.HasMorePages = False
            ' After the last page the text is rebuilt from the grid, so the next print job starts
            ' from the beginning.
            StrPrint = dgv_gridtotext(grdData)
        End If
        fnt.Dispose()
        sf.Dispose()
    End Sub

    ''' <summary>
    ''' Converts the margins before showing the page setup dialog and restores the old values if it
    ''' is cancelled. Margins are in hundredths of an inch, so a margin of 100 becomes Int(25.4 +
    ''' 0.2) * 10 = 250.
    ''' </summary>
    Private Sub M_F_PSetup_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles M_F_PSetup.Click
        Dim ps(3) As Double

        ps(0) = PageSetting.Margins.Left
        ps(1) = PageSetting.Margins.Right
        ps(2) = PageSetting.Margins.Top
        ps(3) = PageSetting.Margins.Bottom

        PageSetting.Margins.Left = Int(PageSetting.Margins.Left * 0.254 + 0.2) * 10
        PageSetting.Margins.Right = Int(PageSetting.Margins.Right * 0.254 + 0.2) * 10
        PageSetting.Margins.Top = Int(PageSetting.Margins.Top * 0.254 + 0.2) * 10
        PageSetting.Margins.Bottom = Int(PageSetting.Margins.Bottom * 0.254 + 0.2) * 10
        PageSetupDialog1.PageSettings = PageSetting

        If PageSetupDialog1.ShowDialog <> Windows.Forms.DialogResult.OK Then
            PageSetting.Margins.Left = CInt(ps(0))
            PageSetting.Margins.Right = CInt(ps(1))
            PageSetting.Margins.Top = CInt(ps(2))
            PageSetting.Margins.Bottom = CInt(ps(3))
        End If
    End Sub

    Private Sub M_F_Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles M_F_Save.Click

        Dim col, row As Integer
        Dim urec As String
        Dim stfile As String

        On Error GoTo gref

        SaveFileDialog1.Filter = "テキストファイル(*.txt)|*.txt|すべてのファイル(*.*)|*.*"

        If SaveFileDialog1.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            stfile = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        If stfile <> "" Then

            FileOpen(1, stfile, OpenMode.Output)

            PrintLine(1, "1," + Format(g_rgridrow, "") + "," + Format(g_rgridcol, ""))
            PrintLine(1, Format(g_rgridrow, "") + "," + Format(g_rgridcol, ""))

            ' Rows and columns run from 0, so captions are written too, and the raw array values
            ' are saved, not the formatted grid text.
            For row = 0 To g_rgridrow
                urec = ""
                For col = 0 To g_rgridcol
                    If col = 0 Then
                        urec = g_rgriddata(row, col)
                    Else
                        urec = urec & "," & g_rgriddata(row, col)
                    End If
                Next col
                PrintLine(1, urec)
            Next row

            PrintLine(1, "")
            PrintLine(1, "")
            FileClose(1)

        End If

        grdData.CurrentCell = grdData.Item(0, 0)

        Exit Sub

' Any failure while writing closes file number 1 and shows a warning that names the file.
gref:
        FileClose(1)
        MsgBox(stfile + "に書き込めません", MsgBoxStyle.Exclamation)

    End Sub

    Private Sub frmResultGrid_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Click
        Me.Focus()
    End Sub

    Private Sub grdData_ClickEvent(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Focus()
    End Sub

    ''' <summary>
    ''' Both Disposed and Closed clear the shared form reference.
    ''' </summary>
    Private Sub frmResultGrid_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Disposed
        g_frmResultGrid2 = Nothing
    End Sub

    ''' <summary>
    ''' Rewrites the shown text of numeric cells in an array rectangle with the format string st.
    ''' grx1 and grx2 are array rows and gry1 and gry2 array columns, in either order, so rows 3 to
    ''' 1 cover grid rows 0 to 2.
    ''' </summary>
    Public Sub set_format(ByVal grx1 As Integer, ByVal gry1 As Integer, ByVal grx2 As Integer, ByVal gry2 As Integer, ByRef st As String)
        Dim gyy As Integer
        Dim gxx As Integer
        Dim row As Integer
        Dim col As Integer
        Dim yy1, yy2 As Integer
        Dim xx1, xx2 As Integer

        On Error GoTo gref

        xx1 = smaller(grx1, grx2)
        xx2 = larger(grx1, grx2)
        yy1 = smaller(gry1, gry2)
        yy2 = larger(gry1, gry2)

        ' gxx holds the row and gyy the column of the current cell, which is restored at gref
        ' after the loop or after an error.
        gxx = grdData.CurrentCell.RowIndex
        gyy = grdData.CurrentCell.ColumnIndex

        For row = xx1 To xx2
            For col = yy1 To yy2
                ' Non-numeric entries keep their text, and entries equal to G_DATAERROR are shown
                ' empty.
                If IsNumeric(g_rgriddata(row, col)) Then
                    If g_rgriddata(row, col) = G_DATAERROR Then
                        grdData.Item(col - 1, row - 1).Value = ""
                    Else
                        grdData.Item(col - 1, row - 1).Value = Format(CDbl(g_rgriddata(row, col)), st)
                    End If
                End If
            Next col
        Next row
gref:
        grdData.CurrentCell = grdData.Item(gyy, gxx)
    End Sub

    Private Sub frmResultGrid_Closed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Closed
        g_frmResultGrid2 = Nothing
    End Sub

    ''' <summary>
    ''' A click on a row caption (column -1) switches to whole-row selection, and a click on a
    ''' column caption (row -1) to whole-column selection.
    ''' </summary>
    Private Sub grdData_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles grdData.CellClick
        If e.ColumnIndex = -1 Then
            grdData.SelectionMode = DataGridViewSelectionMode.RowHeaderSelect
        ElseIf e.RowIndex = -1 Then
            grdData.SelectionMode = DataGridViewSelectionMode.ColumnHeaderSelect
        End If

    End Sub

    ' Under Mono a click on a header raises no CellClick, so the hit test hands it on.
    Private Sub grdData_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles grdData.MouseClick
        Dim hit As DataGridView.HitTestInfo = grdData.HitTest(e.X, e.Y)
        ' A row header hit has column index -1 and a column header hit has row index -1, which is
        ' what grdData_CellClick tests.
        If hit.Type = DataGridViewHitTestType.RowHeader Or hit.Type = DataGridViewHitTestType.ColumnHeader Then
            grdData_CellClick(sender, New DataGridViewCellEventArgs(hit.ColumnIndex, hit.RowIndex))
        End If
    End Sub
End Class

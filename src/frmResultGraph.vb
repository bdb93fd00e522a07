' Draws a bar histogram of the shared result table g_resgraphdata into the pctGraph picture box,
' and lets the user copy, print or save it as a bitmap and step the displayed year. All drawing
' uses a virtual 1000 by 1000 grid, which xratio and yratio scale to the box's pixels; Load and
' Resize recompute both. Every repaint goes through pctGraph_Paint, which points gimage at the
' screen or, when copymode is 1, at a new bitmap kept in pctGraph.Image, and then calls
' disp_histgram. Copy, print and save therefore set copymode and call Refresh before they read
' pctGraph.Image.
Option Strict Off
Option Explicit On
Friend Class frmResultGraph
	Inherits System.Windows.Forms.Form
	''' <summary>
	''' Drawing surface for the current paint; only pctGraph_Paint sets it, so disp_histgram must
	''' run from there.
	''' </summary>
	Private gimage As System.Drawing.Graphics
	''' <summary>
	''' A value of 1 makes the next paint draw into a new bitmap instead of the screen; that paint
	''' sets it back to 0.
	''' </summary>
	Private copymode As Integer
	''' <summary>
	''' Scratch pixel coordinates and sizes, recomputed before each draw call.
	''' </summary>
	Private mygx1 As Single
	Private mygy1 As Single
	Private mygx2 As Single
	Private mygy2 As Single
	Private mygx As Single
	Private mygy As Single
	Private mygw As Single
	Private mygh As Single
	Private mygas As Single
	Private mygaw As Single
	Private mygsw As Single
	Private mygsh As Single
	''' <summary>
	''' Top-left corner of the legend in grid units; each series' entry sits 50 units below the
	''' previous one.
	''' </summary>
	Private gexpx As Double
	Private gexpy As Double
	Private mypen As New System.Drawing.Pen(System.Drawing.Color.Black, 1.0!)
	Private mybrush As New System.Drawing.SolidBrush(g_color(0))
	Private mysbrush As New System.Drawing.SolidBrush(g_color(0))
	Private myfont As System.Drawing.Font
	Private font_size As Single
	Private font_name As String
	Private font_style As System.Drawing.FontStyle
	Private myrect As New System.Drawing.RectangleF
	Private mylength As Integer
	Private myalignment As New System.Drawing.StringFormat
	Private graph_percent As Integer
	Private graph_notes As Integer
	Private graph_label As Integer
	Private graph_point As Integer
	Private graph_regline As Integer
	Private pgraph_regline As Integer
	Private graph_dxy As Object
	Private gr_mean() As Double
	Private gr_var() As Double
	Private gr_reg() As Double
	''' <summary>
	''' Pixels per grid unit: the picture's width and height divided by 1000.
	''' </summary>
	Private xratio As Single
	Private yratio As Single
	Private xyratio As Single
	Private hvar() As Integer
	Private varnumber As Integer
	Private hmat(,) As Integer
	Private dispmax As Integer
	Private dmat(,) As Integer
	Private repmax As Integer
	Private repno() As Integer
	Private yfirst, ylast, ydiv As Double
	Private ynd As Integer
	''' <summary>
	''' Offset added to g_histyear for the title and the overlay line; the Year menu items keep the
	''' sum between 1 and 5.
	''' </summary>
	Dim addyear As Integer
	''' <summary>
	''' Returns 0 after drawing, or 1 when stat_scale returns 1 or a runtime error jumps to
	''' disp_error. Row 0 of the table holds the series labels used by the legend, column 0 holds
	''' the bin start values, and rows and columns from 1 hold the bar heights.
	''' </summary>
	Private Function disp_histgram() As Integer
		On Error GoTo disp_error
		Dim sindex As Integer
		Dim txtwidth As Double
		Dim ddisp(,) As Object
		Dim cmax, cdisp As Double
		Dim rdisp As Double
		Dim i, j, nd As Integer
		Dim ydisp As Double
		Dim xfirst, xlast As Double
		Dim xdata, ydata As Double
		Dim xdata1, ydata1, xdata2, ydata2 As Double
		Dim xstr As String
		Dim xref As Double
		Dim amed As Double
		Dim xnd As Integer
		Dim pyear As Double
		Dim bwidth As Double
		Dim xdisp As Double
		Dim ftmp As Double
		Dim adisp As Double
		Dim yy As Double
		Dim yp As Integer
		Dim totalfreq As Double
		g_message = "Warning! (disp_histgram)"
		ReDim ddisp(g_resgraphrow, g_resgraphcol)
		' In percent mode with a single series, each height becomes its share of the column total;
		' counts 1, 3 and 4 become 12.5, 37.5 and 50.
		If graph_percent = 1 And g_resgraphcol = 1 Then
			totalfreq = 0
			For i = 0 To g_resgraphrow
				For j = 0 To g_resgraphcol
					ddisp(i, j) = g_resgraphdata(i, j)
				Next 
			Next 
			For i = 0 To g_resgraphrow - 1
				totalfreq = totalfreq + ddisp(i + 1, 1)
			Next 
			For i = 0 To g_resgraphrow - 1
				ddisp(i + 1, 1) = ddisp(i + 1, 1) / totalfreq * 100
			Next 
		Else
			For i = 0 To g_resgraphrow
				For j = 0 To g_resgraphcol
					ddisp(i, j) = g_resgraphdata(i, j)
				Next 
			Next 
		End If
		' cmax is the tallest bar across all series, and it stays 0 if no height is positive.
		cmax = 0
		For j = 0 To g_resgraphcol - 1
			For i = 0 To g_resgraphrow - 1
				If cmax < ddisp(i + 1, j + 1) Then
					cmax = ddisp(i + 1, j + 1)
				End If
			Next 
		Next 
		' The bin step is the gap between the first two x values, so at least two data rows are
		' needed; with only one row the index fails and the function returns 1. xlast adds one
		' step so the last bar gets a full slot.
		pyear = ddisp(2, 0) - ddisp(1, 0)
		xfirst = ddisp(1, 0)
		xlast = ddisp(g_resgraphrow, 0) + pyear
		xnd = g_resgraphrow
		cdisp = 0
		sindex = stat_scale(0, cmax)
		If sindex = 1 Then
			disp_histgram = 1
			Exit Function
		End If
		xdisp = gs_div
		ydisp = cmax
		' In axis mode 1, a tick step or top value that has been entered replaces the default; the
		' top is lowered by 2*g_err0 so the rounding loop stops exactly on it.
		If gs_axismode = 1 Then
			' G_DATAERROR marks an axis setting that has not been entered.
			If gs_width(1) <> G_DATAERROR Then
				xdisp = gs_width(1)
			End If
			If gs_last(1) <> G_DATAERROR Then
				ydisp = gs_last(1) - 2 * g_err0
			End If
		End If
		' Rounds the top up to a whole number of ticks. With cmax 37 and a step of 10, adisp runs
		' 10, 20, 30, 40, which gives nd 4 and a top of 40. The step must be positive for the loop
		' to end.
		nd = 0
		adisp = 0
		Do While adisp < ydisp + g_err0
			adisp = adisp + xdisp
			nd = nd + 1
		Loop 
		ydisp = adisp
		' The final top and step are written back to the shared axis settings.
		gs_last(1) = ydisp
		gs_width(1) = xdisp
		rdisp = 900
		mypen.Color = g_color(0)
		' Each bin slot of 800/xnd units is split evenly among the series. With 8 bins and 2
		' series, each bar is 50 units wide and series 1 sits 50 units to the right of series 0.
		bwidth = (rdisp - 100) / xnd / g_resgraphcol
		For j = 0 To g_resgraphcol - 1
			For i = 0 To xnd - 1
				adisp = xfirst + i * pyear
				ftmp = ddisp(i + 1, j + 1)
				' X maps xfirst..xlast onto 100..900. A value v rises 800*v/ydisp above the
				' baseline at y 900, so a value equal to the top reaches y 100.
				xdata = (adisp - xfirst) / (xlast - xfirst) * (rdisp - 100) + 100
				ydata = 900 - ftmp / ydisp * 800
				mygx = CSng((xdata + j * bwidth) * xratio)
				mygy = CSng(ydata * yratio)
				mygw = CSng(bwidth * xratio)
				mygh = CSng((900 - ydata) * yratio)
				mybrush.Color = g_color((j + 9) Mod 16)
				gimage.FillRectangle(mybrush, mygx, mygy, mygw, mygh)
				gimage.DrawRectangle(mypen, mygx, mygy, mygw, mygh)
			Next 
		Next 
		' Overlay line: a 2-pixel line through the bin midpoints, plotting the g_senfreq values
		' for the selected year scaled by g_rgridrow - 2; the column index starts at Int(xfirst).
		If g_histdisp >= 1 Then
			yy = g_rgridrow - 2
			' pyear is reset to 1 here, and the x-axis labels below use it as their step.
			pyear = 1.0#
			mypen.Color = g_color(3)
			mypen.Width = 2
			bwidth = (rdisp - 100) / xnd / g_resgraphcol
			xref = xfirst + 0.5
			' xref and amed hold the previous point, so each pass draws one segment from the
			' previous midpoint to the current one.
			amed = g_senfreq(g_histyear + addyear - 1, Int(xfirst)) * yy
			yp = g_histyear + addyear
			For i = 1 To xnd - 1
				adisp = xfirst + 0.5 + i
				ftmp = g_senfreq(yp - 1, Int(xfirst) + i) * yy
				xdata1 = (xref - xfirst) / (xlast - xfirst) * (rdisp - 100) + 100
				ydata1 = 900 - amed / ydisp * 800
				xdata2 = (adisp - xfirst) / (xlast - xfirst) * (rdisp - 100) + 100
				ydata2 = 900 - ftmp / ydisp * 800
				mygx = CSng(xdata * xratio)
				mygy = CSng(ydata * yratio)
				mygx1 = CSng(xdata1 * xratio)
				mygy1 = CSng(ydata1 * yratio)
				mygx2 = CSng(xdata2 * xratio)
				mygy2 = CSng(ydata2 * yratio)
				gimage.DrawLine(mypen, mygx1, mygy1, mygx2, mygy2)
				xref = adisp
				amed = ftmp
			Next 
			mypen.Width = 1
		End If
		mypen.Color = g_color(0)
		' Both axes run 50 units past the plot area: x from 50 to 950 along the baseline, and y
		' from 50 to 950 at x 100.
		mygx1 = 50 * xratio
		mygy1 = 900 * yratio
		mygx2 = CSng((rdisp + 50) * xratio)
		mygy2 = 900 * yratio
		gimage.DrawLine(mypen, mygx1, mygy1, mygx2, mygy2)
		mygx1 = 100 * xratio
		mygy1 = 50 * yratio
		mygx2 = 100 * xratio
		mygy2 = 950 * yratio
		gimage.DrawLine(mypen, mygx1, mygy1, mygx2, mygy2)
		xstr = "0"
		' xnd + 1 tick marks bound the bins, and each is labeled with xfirst + pyear*i formatted
		' as a whole number.
		For i = 0 To xnd
			xdata = 100 + i * (rdisp - 100) / xnd
			mygx1 = CSng(xdata * xratio)
			mygy1 = 900 * yratio
			mygx2 = 900 * xratio
			mygy2 = 910 * yratio
			gimage.DrawLine(mypen, mygx1, mygy1, mygx1, mygy2)
			mygx = CSng((xdata + 5) * xratio)
			mygy = 915 * yratio
			gimage.DrawString(Format(xfirst + pyear * i, xstr), myfont, mysbrush, mygx, mygy)
		Next 
		xstr = "0"
		' One y tick per step up to the rounded top. Each label is right-aligned to x 78 using the
		' estimated text width and centered vertically on its tick.
		For i = 1 To nd
			ftmp = 900 - i * 800 / nd
			mygx1 = 100 * xratio
			mygy1 = CSng(ftmp * yratio)
			mygx2 = 90 * xratio
			mygy2 = CSng(ftmp * yratio)
			gimage.DrawLine(mypen, mygx1, mygy1, mygx2, mygy2)
			If graph_percent = 1 And g_resgraphcol = 1 Then
				txtwidth = gtextwidth(Format(cdisp + xdisp * i, xstr) + "%", myfont.Size)
				mygx = CSng(78 * xratio - txtwidth)
				mygy = CSng(ftmp * yratio - myfont.Height / 2)
				gimage.DrawString(Format(cdisp + xdisp * i, xstr) + "%", myfont, mysbrush, mygx, mygy)
			Else
				txtwidth = gtextwidth(Format(cdisp + xdisp * i, xstr), myfont.Size)
				mygx = CSng(78 * xratio - txtwidth)
				mygy = CSng(ftmp * yratio - myfont.Height / 2)
				gimage.DrawString(Format(cdisp + xdisp * i, xstr), myfont, mysbrush, mygx, mygy)
			End If
			If graph_percent = 0 Then
			ElseIf graph_percent = 1 Then
				gimage.DrawString(Format(cdisp + xdisp * i, xstr) + "%", myfont, mysbrush, mygx, mygy)
			End If
		Next 
		''draw notes
		If graph_notes = 1 Then
			For j = 0 To g_resgraphcol - 1
				mybrush.Color = g_color((j + 9) Mod 16)
				mygx = CSng(gexpx * xratio)
				mygy = CSng((gexpy + 50 * j) * yratio)
				mygw = CSng(35 * xratio)
				mygh = CSng(30 * yratio)
				gimage.FillRectangle(mybrush, mygx, mygy, mygw, mygh)
				gimage.DrawRectangle(mypen, mygx, mygy, mygw, mygh)
				mygx = CSng((gexpx + 45) * xratio)
				mygy = CSng((gexpy + 50 * j) * yratio)
				gimage.DrawString(ddisp(0, j + 1), myfont, mysbrush, mygx, mygy)
			Next 
		End If
		disp_histgram = 0
		Exit Function
disp_error: 
		disp_histgram = 1
	End Function
	Sub M_F_eXit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_F_eXit.Click
		Me.Dispose()
	End Sub
	''' <summary>
	''' Estimates text width in pixels as the LenGB count of st times half the height of a font of
	''' size fs, instead of measuring the string.
	''' </summary>
	Private Function gtextwidth(ByVal st As String, ByVal fs As Double) As Double
		Dim mfont As New System.Drawing.Font("ＭＳ ゴシック", CSng(fs))
		Dim c As Integer
		c = LenGB(st)
		gtextwidth = c * mfont.Height / 2
		mfont.Dispose()
	End Function
	''' <summary>
	''' Resets the axis settings, creates the 9-point font, sizes the window and fits pctGraph below
	''' the menu strip; errors are ignored by the empty handler.
	''' </summary>
	Private Sub frmResultGraph_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
		On Error GoTo frmResultGraph_Load_Error
		copymode = 0
		ReDim gs_first(1), gs_last(1), gs_width(1)
		gs_axismode = 0
		font_name = "ＭＳ ゴシック"
		font_size = 9
		font_style = System.Drawing.FontStyle.Regular
		myfont = New System.Drawing.Font(font_name, font_size, font_style)
		mylength = 200
		myrect.Width = mylength
		myrect.Height = myfont.Height
		myrect.X = 0
		myrect.Y = 0
		Me.Left = 621
		Me.Top = 300
		Me.Width = 400
		Me.Height = 300
		pctGraph.Left = 0
		pctGraph.Top = MenuStrip1.Height
		pctGraph.Width = Me.ClientRectangle.Width
		pctGraph.Height = Me.ClientRectangle.Height - MenuStrip1.Height
		Me.Text = g_resgraphcaption & " Year:" & Format(g_histyear + addyear, "") & " (" & Format(pctGraph.Width, "") & "," & Format(pctGraph.Height, "") & ")"
		xratio = CSng(pctGraph.Width / 1000)
		yratio = CSng(pctGraph.Height / 1000)
		xyratio = pctGraph.Height / pctGraph.Width
		graph_notes = 0
		graph_regline = 0
		addyear = 0
		Me.Focus()
		Exit Sub

frmResultGraph_Load_Error: 
	End Sub

	''' <summary>
	''' Recreates the font and refits the picture box and the ratios, then Refresh repaints at the
	''' new scale.
	''' </summary>
	Sub frmResultGraph_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
		On Error GoTo frmResultGraph_Resize_Error
		If Not IsNothing(myfont) Then myfont.Dispose()
		myfont = New System.Drawing.Font(font_name, font_size, font_style)
		pctGraph.Left = 0
		pctGraph.Top = MenuStrip1.Height
		pctGraph.Width = Me.ClientRectangle.Width
		pctGraph.Height = Me.ClientRectangle.Height - MenuStrip1.Height
		Me.Text = g_resgraphcaption & " Year:" & Format(g_histyear + addyear, "") & " (" & Format(pctGraph.Width, "") & "," & Format(pctGraph.Height, "") & ")"
		xratio = CSng(pctGraph.Width / 1000)
		yratio = CSng(pctGraph.Height / 1000)
		xyratio = pctGraph.Height / pctGraph.Width
		Me.Refresh()
		Exit Sub

frmResultGraph_Resize_Error: 
	End Sub
	Private Sub pctGraph_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pctGraph.Paint
		On Error GoTo pctGraph_Paint_Error
		Dim mybitmap As System.Drawing.Bitmap
		gimage = e.Graphics
		' A copy, print or save request draws into a new bitmap the size of the box and stores it
		' as pctGraph.Image; clearing the flag sends later paints back to the screen.
		If copymode = 1 Then
			mybitmap = New System.Drawing.Bitmap(pctGraph.Width, pctGraph.Height)
			pctGraph.Image = mybitmap
			gimage = System.Drawing.Graphics.FromImage(pctGraph.Image)
			copymode = 0
		End If
		' The white fill comes first so that bars and text are drawn over a blank background.
		Dim Br As System.Drawing.Brush = New System.Drawing.SolidBrush(System.Drawing.Color.White)
		gimage.FillRectangle(Br, 0, 0, pctGraph.Width, pctGraph.Height)
		Br.Dispose()
		disp_histgram()
		' The bitmap's Graphics is released once drawn; the PictureBox owns e.Graphics.
		If Not gimage Is e.Graphics Then gimage.Dispose()

		Exit Sub

pctGraph_Paint_Error: 
	End Sub
	''' <summary>
	''' Refresh paints synchronously, so the new bitmap is in pctGraph.Image before it goes on the
	''' clipboard.
	''' </summary>
	Public Sub M_E_Copy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Copy.Click
		copymode = 1
		pctGraph.Refresh()

		Clipboard.SetDataObject(pctGraph.Image)
	End Sub

	''' <summary>
	''' Resets the shared settings and clears the global form reference, so the next graph starts in
	''' axis mode 0.
	''' </summary>
	Private Sub frmResultGraph_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
		g_graphdxy = 0
		gs_axismode = 0
		g_frmResultGraph = Nothing

	End Sub

	''' <summary>
	''' Prints using the shared PageSetting. A cancelled dialog prints nothing, and exceptions are
	''' shown in a message box.
	''' </summary>
	Private Sub M_F_Print_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_F_Print.Click
		Try
			PrintDocument1.DefaultPageSettings = PageSetting

			PrintDialog1.Document = PrintDocument1
			If PrintDialog1.ShowDialog = DialogResult.OK Then
				PrintDocument1.Print()
			Else
				Exit Sub
			End If
		Catch ex As Exception
			MessageBox.Show(ex.Message)
		End Try
	End Sub

	''' <summary>
	''' Renders a new bitmap and draws it unscaled at the page's left and top margins.
	''' </summary>
	Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As System.Drawing.Printing.PrintPageEventArgs) Handles PrintDocument1.PrintPage
		copymode = 1
		pctGraph.Refresh()
		e.Graphics.DrawImage(pctGraph.Image, PageSetting.Margins.Left, PageSetting.Margins.Top)

	End Sub

	Private Sub M_F_PSetup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_F_PSetup.Click
		Dim mymargin(3) As Double
		mymargin(0) = PageSetting.Margins.Left
		mymargin(1) = PageSetting.Margins.Right
		mymargin(2) = PageSetting.Margins.Top
		mymargin(3) = PageSetting.Margins.Bottom

		' Each margin is multiplied by 0.254, raised by 0.2, truncated and then multiplied by 10;
		' for example, 100 becomes Int(25.6)*10 = 250.
		PageSetting.Margins.Left = Int(PageSetting.Margins.Left * 0.254 + 0.2) * 10
		PageSetting.Margins.Right = Int(PageSetting.Margins.Right * 0.254 + 0.2) * 10
		PageSetting.Margins.Top = Int(PageSetting.Margins.Top * 0.254 + 0.2) * 10
		PageSetting.Margins.Bottom = Int(PageSetting.Margins.Bottom * 0.254 + 0.2) * 10

		PageSetupDialog1.PageSettings = PageSetting
		' OK keeps the values from the dialog, while Cancel restores the margins saved in
		' mymargin.
		If PageSetupDialog1.ShowDialog = DialogResult.OK Then
		Else
			PageSetting.Margins.Left = mymargin(0)
			PageSetting.Margins.Right = mymargin(1)
			PageSetting.Margins.Top = mymargin(2)
			PageSetting.Margins.Bottom = mymargin(3)
		End If
	End Sub

	Private Sub M_F_Save_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_F_Save.Click
		On Error GoTo image_save_error

		' Renders the bitmap before the dialog opens, so the saved file matches the current view.
		copymode = 1
		pctGraph.Refresh()
		SaveFileDialog1.Filter = "ビットマップファイル(*.bmp)|*.bmp|すべてのファイル(*.*)|*.*"
		' ダイアログを表示する
		Dim stfile As String
		If SaveFileDialog1.ShowDialog = System.Windows.Forms.DialogResult.OK Then
			stfile = SaveFileDialog1.FileName
		Else
			Exit Sub
		End If
		If stfile <> "" Then
			pctGraph.Image.Save(stfile)
		End If
		Exit Sub

' Any failure after the handler is set, including during rendering, shows a warning that names the
' file.
image_save_error: 
		MsgBox(stfile & "に書き込めません", MsgBoxStyle.Exclamation)
	End Sub
	Private Sub pctGraph_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pctGraph.Click

	End Sub
	''' <summary>
	''' Moves the displayed year up while keeping g_histyear + addyear at 5 or below; the repaint
	''' redraws the overlay for the new year.
	''' </summary>
	Private Sub M_YUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_YUp.Click
		If g_histyear + addyear < 5 Then
			addyear = addyear + 1
			Me.Text = g_resgraphcaption & " Year:" & Format(g_histyear + addyear, "") & " (" & Format(pctGraph.Width, "") & "," & Format(pctGraph.Height, "") & ")"
			Me.Refresh()
		End If
	End Sub

	''' <summary>
	''' Moves the displayed year down while keeping g_histyear + addyear at 1 or above, which keeps
	''' the g_senfreq row index yp - 1 from going below 0.
	''' </summary>
	Private Sub M_YDown_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles M_YDown.Click
		If g_histyear + addyear > 1 Then
			addyear = addyear - 1
			Me.Text = g_resgraphcaption & " Year:" & Format(g_histyear + addyear, "") & " (" & Format(pctGraph.Width, "") & "," & Format(pctGraph.Height, "") & ")"
			Me.Refresh()
		End If
	End Sub

End Class

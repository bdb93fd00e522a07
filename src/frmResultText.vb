' Shows a block of result text in a resizable text box and lets the user copy, cut, paste, print,
' save or overwrite it. The caller sets the caption and text globals before creating the form. The
' constructor shows the form, Load copies both globals into the window, and Close or Dispose
' clears the overwrite path and the global form reference. Printing shares StrPrint between the
' menu handler and the PrintPage handler, and uses the shared PageSetting that the page setup
' handler edits.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports System
Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Windows.Forms

Friend Class frmResultText
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Showing the form from the constructor means creating an instance displays it at once, and
    ''' that triggers Load.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        InitializeComponent()
        Me.Show()
    End Sub

    Private Sub frmResultText_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load

        Me.Text = g_restextcaption
        txtData.Text = ""
        txtData.Text = g_restextdata
        ' Puts the caret at the start with nothing selected, so the box opens scrolled to the top.
        txtData.Select(0, 0)

        ' The text global is emptied once it has been read, so a later window opened without new
        ' data shows an empty box rather than this text.
        g_restextdata = ""

    End Sub

    Private Sub frmResultText_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' Pins the text box to the whole client area on every resize, so it always fills the
        ' window.
        txtData.Top = 0
        txtData.Left = 0
        txtData.Width = Me.ClientRectangle.Width
        txtData.Height = Me.ClientRectangle.Height
    End Sub

    Private Sub frmResultText_Closed(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Closed
        ' Clearing the global reference lets other code see that no result window is open, and
        ' clearing the path disables overwrite for the next window.
        g_selfilename3 = ""
        g_frmResultText = Nothing
    End Sub

    ''' <summary>
    ''' Opening this menu item's popup runs the same action as clicking it; the other Popup handlers
    ''' follow the same pattern.
    ''' </summary>
    Public Sub M_E_Acopy_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Acopy.Popup
        M_E_Acopy_Click(eventSender, eventArgs)
    End Sub

    Public Sub M_E_Acopy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Acopy.Click

        ' Copies the whole text, whereas the Copy item below copies only the selection.
        System.Windows.Forms.Clipboard.SetDataObject(txtData.Text)

    End Sub

    Public Sub M_E_Copy_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Copy.Popup
        M_E_Copy_Click(eventSender, eventArgs)
    End Sub
    Public Sub M_E_Copy_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Copy.Click

        System.Windows.Forms.Clipboard.SetDataObject(txtData.SelectedText)

    End Sub

    Public Sub M_E_Cut_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_cuT.Popup
        M_E_Cut_Click(eventSender, eventArgs)
    End Sub
    Public Sub M_E_Cut_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_cuT.Click

        System.Windows.Forms.Clipboard.SetDataObject(txtData.SelectedText)
        ' Replacing the selection with an empty string deletes it after it has been copied.
        txtData.SelectedText = ""

    End Sub

    Public Sub M_E_Paste_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Paste.Popup
        M_E_Paste_Click(eventSender, eventArgs)
    End Sub
    Public Sub M_E_Paste_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_E_Paste.Click

        Dim temp As String
        temp = ""

        Dim iData As System.Windows.Forms.IDataObject
        iData = System.Windows.Forms.Clipboard.GetDataObject

        ' When the clipboard holds no text, temp stays empty, so the paste just deletes the
        ' current selection.
        If (iData.GetDataPresent(DataFormats.Text)) Then
            temp = iData.GetData(DataFormats.Text).ToString
        End If

        txtData.SelectedText = temp

    End Sub

    Public Sub M_F_eXit_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_F_eXit.Popup
        M_F_eXit_Click(eventSender, eventArgs)
    End Sub
    Public Sub M_F_eXit_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_F_eXit.Click

        Me.Close()

    End Sub

    Public Sub M_F_Print_Popup(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles M_F_Print.Popup
        M_F_Print_Click(eventSender, eventArgs)
    End Sub

    '印刷中に保持する必要のある用紙のデータ
    Private StrPrint As String

    ''' <summary>
    ''' StrPrint holds the text still to be printed between successive PrintPage events.
    ''' </summary>
    Private Sub M_F_Print_Click(ByVal sender As Object, ByVal e As EventArgs) Handles M_F_Print.Click

        Try
            '用紙設定されているPageSettingsを規定（デフォルト）のPageSettingsに設定
            PrintDocument1.DefaultPageSettings = PageSetting
            '印刷するテキストを設定
            StrPrint = txtData.Text
            '印刷対象をプロパティ.Documentに設定
            PrintDialog1.Document = PrintDocument1

            '印刷ダイアログを表示し、印刷の開始
            If PrintDialog1.ShowDialog() = DialogResult.OK Then
                ' Print raises PrintPage once per page until the handler sets HasMorePages to
                ' False.
                PrintDocument1.Print()
            Else
                Exit Sub
            End If
        Catch ex As Exception

            MessageBox.Show(ex.Message)

        End Try

    End Sub

    Private Sub PrintDocument1_PrintPage(ByVal sender As Object, ByVal e As PrintPageEventArgs) Handles PrintDocument1.PrintPage

        '印刷フォント
        Dim printFont As Font = New Font("ＭＳ ゴシック", 10.5F)
        '印刷が開始された文字数
        Dim printChars As Integer
        '印刷した行数
        Dim linesPerPage As Integer
        Dim strFormat As StringFormat
        Dim loc As RectangleF
        ' loc is the full margin box used for drawing. area is one font line shorter, so measuring
        ' stops a line early and the last line is not clipped at the bottom margin.
        Dim area As SizeF

        '印刷用の書式を設定
        strFormat = New StringFormat()

        '印刷可能範囲(印刷を開始する位置)
        loc = New RectangleF(
            e.MarginBounds.Left,
            e.MarginBounds.Top,
            e.MarginBounds.Width,
            e.MarginBounds.Height)

        '印刷可能範囲(印刷に使用可能な範囲)
        area = New SizeF(
            e.MarginBounds.Width,
            e.MarginBounds.Height - printFont.GetHeight(e.Graphics))

        '１ページ内に印刷できる文字数と行数をカウントする
        e.Graphics.MeasureString(StrPrint, printFont, area, strFormat, printChars, linesPerPage)

        ' MeasureString returns in printChars how many characters fit. For example, with 1000
        ' characters left and 800 fitting, this page draws the first 800, StrPrint keeps the last
        ' 200, and the next page draws those.
        Dim p_data As String

        '印刷する文字列
        p_data = StrPrint.Substring(0, printChars)

        '印刷
        e.Graphics.DrawString(p_data, printFont, Brushes.Black, loc, strFormat)

        '印刷していない文字列があるか調べる
        If printChars < StrPrint.Length Then
            '印刷していない文字列があるとき
            '次のページでも PrintPage イベントが発生する
            StrPrint = StrPrint.Substring(printChars)
            '印刷するものが発生していることを通知する
            e.HasMorePages = True
        Else
            '印刷していない文字列がないとき
            '印刷が完了したことを通知する
            e.HasMorePages = False
            '次のページでの PrintPage イベントは発生しない
            StrPrint = txtData.Text
        End If
        ' The font and format are created anew for each page, so they are disposed here every
        ' time.
        printFont.Dispose()
        strFormat.Dispose()
    End Sub

    Private Sub M_F_PSetup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles M_F_PSetup.Click
        ' The original margins are saved so they can be restored if the dialog is cancelled.
        Dim i_margins(0 To 3) As Double

        i_margins(0) = PageSetting.Margins.Left
        i_margins(1) = PageSetting.Margins.Right
        i_margins(2) = PageSetting.Margins.Top
        i_margins(3) = PageSetting.Margins.Bottom

        ' Each margin goes through Int(m * 0.254 + 0.2) * 10. For example, 100 gives Int(25.6) =
        ' 25, so the dialog receives 250.
        PageSetting.Margins.Left = Int(PageSetting.Margins.Left * 0.254 + 0.2) * 10
        PageSetting.Margins.Right = Int(PageSetting.Margins.Right * 0.254 + 0.2) * 10
        PageSetting.Margins.Top = Int(PageSetting.Margins.Top * 0.254 + 0.2) * 10
        PageSetting.Margins.Bottom = Int(PageSetting.Margins.Bottom * 0.254 + 0.2) * 10

        '用紙設定ダイアログへ設定されている内容を反映する
        PageSetupDialog1.PageSettings = PageSetting

        ' On OK the dialog has already written its values into PageSetting, so nothing more is
        ' needed.
        If PageSetupDialog1.ShowDialog = DialogResult.OK Then
            '現在の用紙設定をPageSetting変数へ設定する
        Else
            PageSetting.Margins.Left = i_margins(0)
            PageSetting.Margins.Right = i_margins(1)
            PageSetting.Margins.Top = i_margins(2)
            PageSetting.Margins.Bottom = i_margins(3)
        End If
    End Sub


    Private Sub frmResultText_Click(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Click
        ' Clicking either the form or the text box gives focus to the form.
        Me.Focus()
    End Sub

    Private Sub txtData_Click(ByVal sender As Object, ByVal e As EventArgs) Handles txtData.Click
        Me.Focus()
    End Sub

    Private Sub M_F_Save_Click(ByVal sender As Object, ByVal e As EventArgs) Handles M_F_Save.Click
        ' Any runtime error below jumps to L0.
        On Error GoTo L0

        Dim filename3 As String

        SaveFileDialog1.Filter = "テキストファイル(*.txt)|*.txt|csvファイル(*.csv)|*.csv|すべてのファイル(*.*)|*.*"

        If SaveFileDialog1.ShowDialog = DialogResult.OK Then
            filename3 = SaveFileDialog1.FileName
        Else
            Exit Sub
        End If

        If filename3 <> "" Then
            ' Output mode replaces any existing file, and PrintLine writes the text followed by a
            ' line break. File number 1 is always used here.
            FileOpen(1, filename3, OpenMode.Output)
            PrintLine(1, txtData.Text)
            FileClose(1)
        End If


        Exit Sub

L0:
        ' File 1 is closed on error, so the next save or overwrite can open that number again.
        FileClose(1)
        MsgBox(filename3 & "に書き込めません", MsgBoxStyle.Exclamation)
    End Sub

    Private Sub M_F_Overwrite_Click(ByVal sender As Object, ByVal e As EventArgs) Handles M_F_Overwrite.Click
        On Error GoTo L0

        Dim ans As Short

        ' Overwrite only works when g_selfilename3 has been set elsewhere; closing the form clears
        ' it.
        If g_selfilename3 = "" Then
            MsgBox("We Can't Overwrite.", MsgBoxStyle.Exclamation)
            Exit Sub
        Else
            ans = MsgBox("Overwrite OK?", MsgBoxStyle.OkCancel)
            If ans = MsgBoxResult.Cancel Then
                Exit Sub
            End If
        End If

        ' A path ending in a backslash is skipped without writing anything and without a message.
        If g_selfilename3 <> "" And Mid(g_selfilename3, Len(g_selfilename3), 1) <> "\" Then
            FileOpen(1, g_selfilename3, OpenMode.Output)
            PrintLine(1, txtData.Text)
            FileClose(1)
        End If

        Exit Sub

L0:
        FileClose(1)
        MsgBox("We can't write to " & g_selfilename3, MsgBoxStyle.Exclamation)
    End Sub

    Private Sub frmResultText_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Disposed

        ' The same cleanup as Closed runs again when the form is disposed.
        g_selfilename3 = ""
        g_frmResultText = Nothing

    End Sub

End Class

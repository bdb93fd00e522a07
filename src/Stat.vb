''' <summary>
''' Loads selected columns of the grid data held in g_rgriddata into module-wide arrays, reshapes
''' them, and computes descriptive statistics, category counts, correlations and chart axis scales
''' from those arrays. Callers set gs_pvarnumber and gs_pvardata to the chosen grid column numbers,
''' then call stat_makedata. stat_makedata copies that selection into the working list and calls
''' stat_setdata in a mode picked from its own mode and gs_missing; for some modes it then calls
''' stat_resetdata to split the data by key. The calculation routines (stat_primary, stat_mean,
''' stat_correl, stat_setcategory1) then read gs_data, gs_recnumber and gs_varname and write their
''' results into further gs_ arrays, so they must run after the data has been built. The scale
''' routines work only from the bounds they are given and set gs_init, gs_div and gs_end for
''' drawing.
''' </summary>
Module Stat

    '<共通>
    Public Const DO_ENABLE As Integer = 0
    ''' <summary>
    ''' The values 0 to 6 are the mode argument of stat_makedata, and each one selects a different
    ''' way of building gs_data.
    ''' </summary>
    Public Const STORED_ONLY As Integer = 1
    Public Const STORED_FILL As Integer = 2
    Public Const STORED_ALL As Integer = 3
    Public Const STORED_AVERAGE_ROW As Integer = 4
    Public Const STATISTIC_MODE As Integer = 5
    Public Const STATISTIC_RESET As Integer = 6
    ''' <summary>
    ''' The values 0 to 2 are stored in gs_missing. stat_makedata reads them to choose between
    ''' listwise, pairwise and key-only filtering of blank or missing cells.
    ''' </summary>
    Public Const MISSINGDATA_NORMAL As Integer = 0
    Public Const MISSINGDATA_IGNORE As Integer = 1
    Public Const MISSINGDATA_REIGNORE As Integer = 2
    Public gs_missing As Integer                '欠損値データの有無
    Public gs_signif As Integer                 '有意検定を行うか
    ''' <summary>
    ''' stat_init sets this to 0.05.
    ''' </summary>
    Public gs_sigvalue As Double                '有意水準
    Public gs_Yates As Integer                  'Yatesの補正を行うか
    Public gs_sethidden As Integer              '欠損状態にある値を検索の対象とするかどうか
    ''' <summary>
    ''' gs_pvarnumber and gs_pvardata hold the selection the caller made. stat_makedata copies them
    ''' into gs_varnumber and gs_vardata on every call, so regrouping never changes the primary
    ''' selection.
    ''' </summary>
    Public gs_pvarnumber As Integer             '解析データの変数の数（primary)
    Public gs_varnumber As Integer              '解析データの変数の数(作業用)
    ''' <summary>
    ''' Each entry is a grid column number. Column 0 of the grid holds record names and row 0 holds
    ''' variable names.
    ''' </summary>
    Public gs_pvardata() As Integer             '解析データ（primary)
    Public gs_vardata() As Integer              '解析データの変数番号配列（作業用）
    Public gs_varname() As Object               '解析データの変数名
    ''' <summary>
    ''' Entry j is the number of filled rows in column j of gs_data. Listwise and positional loading
    ''' give every column the same count, while pairwise loading and regrouping can give the columns
    ''' different counts.
    ''' </summary>
    Public gs_recnumber() As Integer            '解析データのレコード数(変数ごとに異なる場合がある)
    Public gs_recname2(,) As Object             '解析データのレコード名（２次元）
    Public gs_recname1() As Object              '解析データのレコード名（１次元）
    ''' <summary>
    ''' Indexed as (row, variable). Kept rows are packed from row 0 upward, so only the first
    ''' gs_recnumber(j) rows of column j are meaningful.
    ''' </summary>
    Public gs_data(,) As Object                 '解析データ（２次元）
    Public gs_data3(,,) As Object               '解析対象データ（３次元）
    Public gs_estnumber As Integer              '推定データのレコード数（入力受付時、gs_casenumberである）
    Public gs_estdata(,) As Object              '相手先データ
    Public gs_estrecname() As String            '推定対象データのレコード名

    '<分割表>
    Public gs_category As Integer               '分割表に用いるカテゴリーの数
    ''' <summary>
    ''' stat_setcategory1 and stat_resetdata use this array differently. stat_setcategory1 fills the
    ''' two-entry form described here, while stat_resetdata reallocates it to hold one record count
    ''' per sorted key.
    ''' </summary>
    Public gs_cat() As Integer                  'カテゴリーの数(gs_cat(0):変数の数、gs_cat(1):1変数あたりの最大カテゴリー数)
    Public gs_catname1() As Object              'カテゴリー名（１次元）
    ''' <summary>
    ''' Row 0 holds variable names and row 1 holds the sorted category names. Each row is fixed at
    ''' 101 entries, index 0 to 100.
    ''' </summary>
    Public gs_catname(,) As Object              'カテゴリー名（２次元）
    Public gs_catdata1() As Object              '分割表データ（１次元）
    ''' <summary>
    ''' Indexed as (variable, category). Each cell counts how often that category value occurs in
    ''' that variable.
    ''' </summary>
    Public gs_catdata(,) As Object              '分割表データ（２次元）
    Public gs_maxcatdata As Integer             'maxcatdata()の戻り値

    '<分散分析法>
    Public gs_prim() As StatPrim                '基本統計量

    '<平均値比較法>
    Public gs_no() As Integer                   '変数ごとのサンプルの数（gs_no(i):変数i)
    Public gs_no2(,) As Integer                 '変数ごとのカテゴリーごとのサンプルの数
    Public gs_mean() As Double                  '変数ごとの平均値（gs_mean(i):変数i)
    Public gs_mean2(,) As Double                '変数ごと、カテゴリーごとの平均値
    Public gs_var() As Double                   '変数ごとの不偏分散
    Public gs_var2(,) As Double                 '変数ごと、カテゴリーごとの不偏分散
    Public gs_covar(,) As Double                '共分散
    Public gs_covar3(,,) As Double              '（カテゴリー別）共分散

    '<相関解析法>
    Public gs_correl(,) As Double               '相関係数
    Public gs_pcorrel(,) As Double              '偏回帰係数

    '<軸設定>
    Public gs_init As Double                    '軸補正後データ最小値
    ''' <summary>
    ''' Both stat_scale and stat_histscale set this step size, and both compute gs_init from it.
    ''' </summary>
    Public gs_div As Double                     '軸目盛間隔
    Public gs_end As Double                     '軸補正後データ最大値
    Public gs_first() As Double                 '棒グラフの時、最初の棒の番号
    Public gs_last() As Double                  '棒グラフの時、最後の棒の番号
    Public gs_width() As Double                 '棒の幅
    Public gs_axismode As Integer               '軸モード 1:通常 2:時系列

    '<使用していない>
    Public gs_send() As Object                  '送信データ

    ''' <summary>
    ''' Resets only the analysis settings and the working variable list, leaving the data and result
    ''' arrays as they were. Any error is silently ignored.
    ''' </summary>
    Public Sub stat_init()
        On Error GoTo ErrorHandler
        gs_missing = 0
        gs_signif = 0
        gs_sigvalue = 0.05
        gs_varnumber = 0
        ReDim gs_vardata(0)
        ReDim gs_varname(0)
        Exit Sub
ErrorHandler:
    End Sub
    ''' <summary>
    ''' Copies the selected grid columns into gs_data using one of four filters, then sets the
    ''' record counts and variable names. In mode 1 a row is kept only if every selected cell and
    ''' the row name are filled and not equal to g_missing. Mode 2 filters each variable on its own.
    ''' Mode 3 copies every row in place. Mode 4 checks only the first selected variable. Returns
    ''' FUNCTION_SUCCEED, or FUNCTION_ERR with g_message set.
    ''' </summary>
    Public Function stat_setdata(ByRef mode As Integer) As Integer
        On Error GoTo ErrorHandler

        ' g_rgridrow is the largest number of rows that can survive the filters, so it sizes the
        ' row dimension. The ReDim also clears any earlier data.
        ReDim gs_varname(gs_varnumber - 1)
        ReDim gs_recnumber(gs_varnumber - 1)
        ReDim gs_recname1(g_rgridrow - 1)
        ReDim gs_data(g_rgridrow - 1, gs_varnumber - 1)

        Dim yes As Boolean
        Dim i As Integer
        Dim j As Integer
        Dim tmp As Integer
        ' row(j) is the next free output row for variable j, which lets the columns advance at
        ' different rates in mode 2.
        Dim row(gs_varnumber - 1) As Integer

        For i = 0 To gs_varnumber - 1
            row(i) = 0
        Next i

        If mode = 1 Then
            For i = 1 To g_rgridrow
                ' Rows whose name starts with g_label are skipped in modes 1, 2 and 4.
                If SLeft(g_rgriddata(i, 0), 1) = g_label Then GoTo next_row1
                yes = True
                For j = 0 To gs_varnumber - 1
                    tmp = gs_vardata(j)
                    If g_rgriddata(i, tmp) = "" Or g_rgriddata(i, tmp) = g_missing Or g_rgriddata(i, 0) = "" Then yes = False
                Next j
                If yes = True Then
                    For j = 0 To gs_varnumber - 1
                        tmp = gs_vardata(j)
                        gs_data(row(j), j) = g_rgriddata(i, tmp)
                        row(j) = row(j) + 1
                    Next j
                    ' row(0) - 1 is the output row just written, which keeps the record name
                    ' aligned with its data. For example, if grid row 2 of three has a missing
                    ' cell, grid rows 1 and 3 go to gs_data rows 0 and 1 together with their
                    ' names.
                    gs_recname1(row(0) - 1) = g_rgriddata(i, 0)
                End If
next_row1:
            Next i
        ElseIf mode = 2 Then
            For i = 1 To g_rgridrow
                If SLeft(g_rgriddata(i, 0), 1) = g_label Then GoTo next_row2
                For j = 0 To gs_varnumber - 1
                    tmp = gs_vardata(j)
                    ' Pairwise mode packs each variable's valid cells separately, so row r of one
                    ' column need not come from the same grid row as row r of another. gs_recname1
                    ' is left unfilled in this mode.
                    If g_rgriddata(i, tmp) <> "" And g_rgriddata(i, tmp) <> g_missing And g_rgriddata(i, 0) <> "" Then
                        gs_data(row(j), j) = g_rgriddata(i, tmp)
                        row(j) = row(j) + 1
                    End If
                Next j
next_row2:
            Next i
        ElseIf mode = 3 Then
            ' Positional mode does not skip label rows. Grid row i always goes to gs_data row i -
            ' 1, and a cell that fails the test is stored as "", so later code must filter the
            ' blanks.
            For i = 1 To g_rgridrow
                For j = 0 To gs_varnumber - 1
                    tmp = gs_vardata(j)
                    If g_rgriddata(i, tmp) <> "" And g_rgriddata(i, tmp) <> g_missing And g_rgriddata(i, 0) <> "" Then
                        gs_data(i - 1, j) = g_rgriddata(i, tmp)
                    Else
                        gs_data(i - 1, j) = ""
                    End If
                    row(j) = row(j) + 1
                Next j
                gs_recname1(i - 1) = g_rgriddata(i, 0)
            Next i
        ElseIf mode = 4 Then
            For i = 1 To g_rgridrow
                If SLeft(g_rgriddata(i, 0), 1) = g_label Then GoTo next_row3
                yes = True
                ' Only the first selected variable, used as the key by stat_resetdata, decides
                ' whether a row is kept. The other columns are copied even when they are blank or
                ' missing.
                tmp = gs_vardata(0)
                If g_rgriddata(i, tmp) = "" Or g_rgriddata(i, tmp) = g_missing Or g_rgriddata(i, 0) = "" Then yes = False
                If yes = True Then
                    For j = 0 To gs_varnumber - 1
                        tmp = gs_vardata(j)
                        gs_data(row(j), j) = g_rgriddata(i, tmp)
                        row(j) = row(j) + 1
                    Next j
                    gs_recname1(row(0) - 1) = g_rgriddata(i, 0)
                End If
next_row3:
            Next i
        End If

        For i = 0 To gs_varnumber - 1
            gs_recnumber(i) = row(i)
            ' A blank header produces a generated name. For example, grid column 3 with no header
            ' becomes "var3".
            If g_rgriddata(0, gs_vardata(i)) = "" Then
                gs_varname(i) = "var" & gs_vardata(i)
            Else
                gs_varname(i) = g_rgriddata(0, gs_vardata(i))
            End If
        Next i

        Return FUNCTION_SUCCEED

ErrorHandler:
        g_message = "Warning! (stat_setdata)"
        Return FUNCTION_ERR
    End Function
    Public Function stat_setestdata() As Integer
    End Function
    ''' <summary>
    ''' Builds one shared, sorted list of the distinct values found in all selected variables, then
    ''' counts each value per variable into gs_catdata. For example, with variable 0 holding A, B, A
    ''' and variable 1 holding B, C, the categories are A, B, C, and the count rows are 2,1,0 and
    ''' 0,1,1. Returns FUNCTION_ERR on any error, including more than 101 categories or variables.
    ''' </summary>
    Public Function stat_setcategory1() As Integer
        On Error GoTo ErrorHandler

        ReDim gs_cat(1)
        ' Row 0 of this array stores variable names and row 1 stores categories. Each row has
        ' fixed room for indexes 0 to 100.
        ReDim gs_catname(1, 100)
        gs_cat(0) = gs_varnumber
        gs_cat(1) = 0

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim matched As Integer
        For k = 0 To gs_varnumber - 1
            'カテゴリーの抽出
            For i = 0 To gs_recnumber(k) - 1
                ' The very first value seeds the list. Every later value is compared against all
                ' categories gathered so far, and it is appended only when no match is found.
                If k = 0 And i = 0 Then
                    gs_catname(1, gs_cat(1)) = gs_data(i, k)
                    gs_cat(1) = gs_cat(1) + 1
                Else
                    matched = 0
                    For j = 0 To gs_cat(1) - 1
                        If gs_data(i, k) = gs_catname(1, j) Then matched = 1
                    Next j
                    If matched = 0 Then
                        gs_catname(1, gs_cat(1)) = gs_data(i, k)
                        gs_cat(1) = gs_cat(1) + 1
                    End If
                End If
            Next i
            ' Stores the variable name beside the categories, with the column matching the
            ' variable's index k.
            gs_catname(0, k) = gs_varname(k)
        Next k
        'カテゴリーのソート
        Dim tmp() As Object, tmp2() As Integer, rt As Integer
        ReDim tmp(gs_cat(1) - 1)
        ReDim tmp2(gs_cat(1) - 1)
        For i = 0 To gs_cat(1) - 1
            tmp(i) = gs_catname(1, i)
        Next i
        ' The sort works on a copy, and the sorted values are written back so that category column
        ' j of gs_catdata follows sorted order.
        rt = str_bubble_sort(gs_cat(1), tmp, tmp2, 0)
        If rt = FUNCTION_ERR Then GoTo ErrorHandler
        For i = 0 To gs_cat(1) - 1
            gs_catname(1, i) = tmp(i)
        Next i

        'gs_catdata()データの作成
        ReDim gs_catdata(gs_cat(0) - 1, gs_cat(1) - 1)
        For i = 0 To gs_cat(0) - 1
            For j = 0 To gs_cat(1) - 1
                gs_catdata(i, j) = 0
            Next j
        Next i
        ' Each value is compared with every category name and adds one to the cell for its
        ' variable and the matching category.
        For k = 0 To gs_varnumber - 1
            For i = 0 To gs_recnumber(k) - 1
                For j = 0 To gs_cat(1) - 1
                    If gs_catname(1, j) = gs_data(i, k) Then
                        gs_catdata(k, j) = gs_catdata(k, j) + 1
                    End If
                Next j
            Next i
        Next k
        stat_setcategory1 = FUNCTION_SUCCEED

        Exit Function
ErrorHandler:
        stat_setcategory1 = FUNCTION_ERR
        g_message = "分割表の作成に問題があります。(stat_setcategory1)"
    End Function
    ''' <summary>
    ''' Uses column 0 of gs_data as a grouping key and splits every other column by key value into
    ''' new variables named "key-variable". For example, with the variables grp, x and y, and grp
    ''' values a and b, the result is 2 × (3 − 1) = 4 variables: a-x, a-y, b-x and b-y. gs_data,
    ''' gs_varname, gs_recnumber and gs_varnumber are all replaced, and gs_catname1 and gs_cat
    ''' receive the sorted keys and their record counts.
    ''' </summary>
    Public Function stat_resetdata() As Integer
        On Error GoTo ErrorHandler
        Dim key2() As Object
        Dim dat(,) As Object
        Dim key() As Object
        ' The key tables have room for 201 distinct keys, index 0 to 200.
        ReDim key(200)
        Dim keynumber(200) As Integer
        Dim matched As Integer
        Dim m As Integer
        For m = 0 To 200
            keynumber(m) = 0
        Next m
        ReDim gs_cat(1)
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim k2 As Integer
        Dim maxrecnum As Integer
        Dim newvarnum As Integer
        Dim rt As Integer
        Dim keynumber2() As Integer
        Dim newvarname() As String
        Dim varnum As Integer
        Dim keynum As Integer
        keynum = 0
        ' The first pass finds the distinct keys in their order of first appearance and counts how
        ' many records each key has.
        For j = 0 To gs_recnumber(0) - 1
            If j = 0 Then
                key(keynum) = gs_data(j, 0)
                keynumber(keynum) = keynumber(keynum) + 1
                keynum = keynum + 1
            Else
                matched = 0
                For i = 0 To keynum - 1
                    If gs_data(j, 0) = key(i) Then
                        keynumber(i) = keynumber(i) + 1
                        matched = 1
                    End If
                Next i
                If matched = 0 Then
                    key(keynum) = gs_data(j, 0)
                    keynumber(keynum) = keynumber(keynum) + 1
                    keynum = keynum + 1
                End If
            End If
        Next j

        gs_cat(0) = keynum
        maxrecnum = 0
        ' The largest key count sets the row dimension of the regrouped data, because no new
        ' variable can have more records than its key.
        For i = 0 To keynum - 1
            If keynumber(i) > maxrecnum Then
                maxrecnum = keynumber(i)
            End If
        Next i

        'キーのソート
        ReDim key2(keynum - 1)
        ' str_bubble_sort fills keynumber2 alongside the sorted keys. The code then uses
        ' keynumber2(i) as the original position of the i-th sorted key to pick up that key's
        ' count.
        ReDim keynumber2(keynum - 1)
        For i = 0 To keynum - 1
            key2(i) = key(i)
        Next i
        rt = str_bubble_sort(keynum, key2, keynumber2, 0)
        If rt = FUNCTION_ERR Then GoTo ErrorHandler
        For i = 0 To keynum - 1
            key(i) = key2(i)
        Next i
        gs_category = keynum
        ReDim gs_catname1(keynum - 1)
        ReDim gs_cat(keynum - 1)
        For i = 0 To gs_category - 1
            gs_catname1(i) = key(i)
            ' gs_cat is reallocated here, so it now holds the record count of each key in sorted
            ' order.
            gs_cat(i) = keynumber(keynumber2(i))
        Next i

        '新データの（変数×キー）の値を決定
        newvarnum = keynum * (gs_varnumber - 1)
        gs_category = keynum

        ' There are keynum × (gs_varnumber − 1) new variables, because column 0 is used up as the
        ' key. The keynumber2 array is reused as the fill count for each new variable.
        ReDim dat(maxrecnum - 1, newvarnum - 1)
        ReDim keynumber2(newvarnum - 1)
        For i = 0 To newvarnum - 1
            keynumber2(i) = 0
        Next i
        For j = 0 To gs_recnumber(0) - 1
            For i = 0 To keynum - 1
                If key(i) = gs_data(j, 0) Then
                    For k2 = 1 To gs_varnumber - 1
                        ' The new variable index groups variables by key. For example, with 3
                        ' original variables, key index 1 and variable k2 = 2 give k = 1 × 2 + 2 −
                        ' 1 = 3, which is "b-y" in the example above.
                        k = i * (gs_varnumber - 1) + k2 - 1
                        ' Blank and missing cells are dropped, so each new variable can end up
                        ' with a different record count.
                        If CStr(gs_data(j, k2)) <> "" And CStr(gs_data(j, k2)) <> g_missing Then
                            dat(keynumber2(k), k) = gs_data(j, k2)
                            keynumber2(k) = keynumber2(k) + 1
                        End If
                    Next k2
                End If
            Next i
        Next j

        ' The old names are copied out first because gs_varname is about to be reallocated to the
        ' new size.
        ReDim newvarname(gs_varnumber - 1)
        varnum = gs_varnumber
        For i = 0 To varnum - 1
            newvarname(i) = gs_varname(i)
        Next i

        ' From this point gs_varnumber describes the regrouped data. The primary selection stays
        ' in gs_pvarnumber.
        gs_varnumber = newvarnum
        ReDim gs_varname(newvarnum - 1)
        ReDim gs_recnumber(newvarnum - 1)
        ReDim gs_data(maxrecnum - 1, newvarnum - 1)
        For k = 0 To newvarnum - 1
            ' The name is rebuilt from k by reversing the index formula: the key index is Int(k /
            ' (varnum − 1)) and the variable index is (k Mod (varnum − 1)) + 1. With varnum = 3
            ' and k = 3, this gives key(1) & "-" & the name of variable 2.
            gs_varname(k) = key(Int(k / (varnum - 1))) & "-" & newvarname((k Mod (varnum - 1)) + 1)
            gs_recnumber(k) = keynumber2(k)
            'レコード数文ループ
            For j = 0 To keynumber2(k) - 1
                ' Only the filled rows are copied. The rest of each column stays at its default
                ' value.
                gs_data(j, k) = dat(j, k)
            Next j
        Next k

        stat_resetdata = FUNCTION_SUCCEED

        Exit Function
ErrorHandler:
        stat_resetdata = FUNCTION_ERR
        g_message = "データの再構築に問題があります。(stat_resetdata)"
    End Function
    Public Function stat_setgdata1() As Integer
    End Function
    Public Function stat_setgdata2() As Integer
    End Function
    ''' <summary>
    ''' Collects the distinct values of grid column obs from rows 1 to g_rgridrow, ignoring blank
    ''' cells and cells equal to g_missing, and stores them sorted in gs_catname1 with their number
    ''' in gs_category. Label rows are not skipped here, and the list has room for 101 distinct
    ''' values.
    ''' </summary>
    Public Function stat_getcategory(ByRef obs As Integer) As Integer
        On Error GoTo ErrorHandler

        Dim i As Integer
        Dim j As Integer
        Dim rt As Integer
        Dim matched As Integer
        Dim part() As Object
        Dim part2() As Integer

        ReDim part(100)

        Dim rownum As Integer = g_rgridrow
        Dim no As Integer = 0
        ' Reads grid rows 1 to g_rgridrow of column obs and skips blank and missing cells.
        For i = 0 To rownum - 1
            matched = 0
            Dim category As String = g_rgriddata(i + 1, obs)
            For j = 0 To no - 1
                If category = part(j) Then
                    matched = 1
                    Exit For
                End If
            Next j
            ' A value is added only if it is new, filled and not missing, so no counts the
            ' distinct values found.
            If matched = 0 And category <> "" And category <> g_missing Then
                part(no) = category
                no = no + 1
            End If
        Next i
        'ソート
        ReDim part2(no - 1)
        ' Only the first no entries of part are sorted, and the sorted values are read back from
        ' part.
        rt = str_bubble_sort(no, part, part2, 0)
        If rt = FUNCTION_ERR Then GoTo ErrorHandler

        gs_category = no
        ReDim gs_catname1(gs_category - 1)
        For i = 0 To gs_category - 1
            gs_catname1(i) = part(i)
        Next i
        Return FUNCTION_SUCCEED
ErrorHandler:
        stat_getcategory = FUNCTION_ERR
        g_message = "カテゴリ名の取得に問題があります。(stat_getcategory)"
    End Function
    Public Function stat_setsigrank(ByRef med As Double, no As Integer) As Integer
    End Function
    Public Function stat_setrank() As Integer
    End Function
    Public Function stat_totalrank(ByRef ret() As Double) As Integer
    End Function
    Public Function stat_rank(ByRef no As Integer, ByRef data() As Double, ByRef r() As Double) As Integer
    End Function
    ''' <summary>
    ''' Rebuilds the working data from the primary selection according to mode and gs_missing. With
    ''' DO_ENABLE and STATISTIC_RESET the rows are also regrouped by the first variable. Returns
    ''' FUNCTION_SUCCEED, or FUNCTION_ERR with the message left by the failing step.
    ''' </summary>
    Public Function stat_makedata(ByRef mode As Integer) As Integer
        Dim stmp As Integer
        Dim i As Integer
        Dim j As Integer
        Dim med As Double
        On Error GoTo ErrorHandler
        ' The selection is restored from the primary copy on every call. This is needed because
        ' stat_resetdata and the row-average branch overwrite gs_varnumber.
        gs_varnumber = gs_pvarnumber
        ReDim gs_vardata(gs_varnumber - 1)
        For i = 0 To gs_varnumber - 1
            gs_vardata(i) = gs_pvardata(i)
        Next i
        'Primary data setting
        If mode = DO_ENABLE Then
            ' In ignore modes only the key column must be valid, because stat_resetdata drops
            ' blank and missing values of the other columns itself. In normal mode whole rows are
            ' filtered out first.
            If gs_missing = MISSINGDATA_IGNORE Or gs_missing = MISSINGDATA_REIGNORE Then
                stmp = stat_setdata(4)
            Else
                stmp = stat_setdata(1)
            End If
            If stmp = FUNCTION_ERR Then GoTo failed
            stmp = stat_resetdata()
            If stmp = FUNCTION_ERR Then GoTo failed
        ElseIf mode = STORED_ONLY Then
            ' In REIGNORE mode each variable keeps all of its own valid values (pairwise).
            ' Otherwise only complete rows are kept.
            If gs_missing = MISSINGDATA_NORMAL Or gs_missing = MISSINGDATA_IGNORE Then
                stmp = stat_setdata(1)
            ElseIf gs_missing = MISSINGDATA_REIGNORE Then
                stmp = stat_setdata(2)
            End If
            If stmp = FUNCTION_ERR Then GoTo failed
        ElseIf mode = STORED_FILL Then
            If gs_missing = MISSINGDATA_NORMAL Then
                stmp = stat_setdata(1)
            ElseIf gs_missing = MISSINGDATA_REIGNORE Or gs_missing = MISSINGDATA_IGNORE Then
                stmp = stat_setdata(2)
            End If
            If stmp = FUNCTION_ERR Then GoTo failed
        ElseIf mode = STORED_ALL Then
            ' This assignment to gs_missing persists after the call and changes the branch taken
            ' by later calls.
            gs_missing = MISSINGDATA_IGNORE
            stmp = stat_setdata(1)
            If stmp = FUNCTION_ERR Then GoTo failed
        ElseIf mode = STORED_AVERAGE_ROW Then
            ' After listwise loading, each value is replaced by its difference from the mean of
            ' its row. For example, a row of 4 and 6 has a mean of 5 and becomes −1 and 1.
            gs_missing = MISSINGDATA_IGNORE
            stmp = stat_setdata(1)
            If stmp = FUNCTION_ERR Then GoTo failed
            'Primary data を変換する。
            For i = 0 To gs_recnumber(0) - 1
                med = 0#
                For j = 0 To gs_varnumber - 1
                    med = med + gs_data(i, j)
                Next j
                med = med / gs_varnumber
                For j = 0 To gs_varnumber - 1
                    gs_data(i, j) = gs_data(i, j) - med
                Next j
            Next i
            'gs_varnameの書き換え
            If gs_varnumber = 2 Then
                ' With two variables the centered columns are negatives of each other, so only the
                ' first is kept and it is named "A-B". With more variables each column is renamed
                ' with the suffix "行平均".
                gs_varnumber = 1
                gs_varname(0) = gs_varname(0) & "-" & gs_varname(1)
            Else
                For j = 0 To gs_varnumber - 1
                    gs_varname(j) = gs_varname(j) & "-" & "行平均"
                Next j
            End If
        ElseIf mode = STATISTIC_MODE Then
            ' Both statistic modes load rows in place with blanks kept as "". The reset mode then
            ' regroups them by key.
            stmp = stat_setdata(3)
            If stmp = FUNCTION_ERR Then GoTo failed
        ElseIf mode = STATISTIC_RESET Then
            stmp = stat_setdata(3)
            If stmp = FUNCTION_ERR Then GoTo failed
            stmp = stat_resetdata()
            If stmp = FUNCTION_ERR Then GoTo failed
        End If
        Return FUNCTION_SUCCEED

' Returns without setting g_message, so the message from the step that failed is kept.
failed:
        Return FUNCTION_ERR

ErrorHandler:
        stat_makedata = FUNCTION_ERR
        g_message = "データの読込みに問題があります。(stat_makedata)"
    End Function
    Public Function stat_dispmean() As Integer
    End Function
    ''' <summary>
    ''' Computes, for each working variable, the count, maximum, minimum, mean, median, range,
    ''' population and unbiased variance and standard deviation, skewness and kurtosis, and stores
    ''' them in gs_prim. It reads the first gs_recnumber(j) rows of each column without filtering,
    ''' so it expects data loaded with packed numeric cells.
    ''' </summary>
    Public Function stat_primary() As Integer
        On Error GoTo ErrorHandler

        ReDim gs_prim(gs_varnumber)

        Dim dmax As Double
        Dim dmin As Double
        Dim i As Integer
        Dim j As Integer
        Dim rt As Integer
        Dim med As Double
        Dim sum As Double
        Dim sum2 As Double
        Dim var As Double      'varianceUB
        Dim var2 As Double     'variance
        Dim std As Double      'standard deviation
        Dim std2 As Double     'standard deviationUB
        Dim skew As Double
        Dim kurt As Double
        Dim no As Integer
        Dim median As Double

        For j = 0 To gs_varnumber - 1
            ' The values are copied into a local array so they can be sorted for the median
            ' without reordering gs_data.
            Dim data(gs_recnumber(j) - 1) As Double

            'calculating maximum, minimum, and average
            sum = 0.0
            sum2 = 0.0
            For i = 0 To gs_recnumber(j) - 1
                If i = 0 Then
                    dmax = gs_data(i, j)
                    dmin = gs_data(i, j)
                Else
                    If dmax < gs_data(i, j) Then
                        dmax = gs_data(i, j)
                    End If
                    If dmin > gs_data(i, j) Then
                        dmin = gs_data(i, j)
                    End If
                End If
                sum = sum + gs_data(i, j)
                sum2 = sum2 + gs_data(i, j) ^ 2
                data(i) = Val(gs_data(i, j))
            Next i
            no = gs_recnumber(j)
            ' The population variance is E[x²] − mean². For the values 1, 2, 3: sum = 6 and sum2 =
            ' 14, so the mean is 2, the population variance is 14/3 − 4 ≈ 0.667, and the unbiased
            ' variance is 0.667 × 3/2 = 1.
            med = sum / no     '平均

            'calculating standard deviation and the variance
            var2 = ((sum2 / no) - med ^ 2)      '分散
            std = var2 ^ 0.5         '標準偏差
            ' With a single record the n − 1 divisor would be zero, so both unbiased values are
            ' set to DUMMY_DOUBLE instead.
            If no = 1 Then           'UB..unbias
                var = DUMMY_DOUBLE     'UB 分散（不偏推定量）
                std2 = DUMMY_DOUBLE    'UB 標準偏差
            Else
                var = var2 * no / (no - 1)  'UB 分散（不偏推定量）
                std2 = var ^ 0.5       'UB 標準偏差
            End If

            'calculating median
            rt = quick_sort(0, no - 1, data)
            ' For an odd count such as 5 the median is data(2). For an even count such as 4 it is
            ' the average of data(1) and data(2).
            If no Mod 2 = 1 Then
                median = data(Int(no / 2))
            Else
                median = (data(Int(no / 2) - 1) + data(Int(no / 2))) / 2#
            End If

            sum = 0.0
            sum2 = 0.0
            'calculating skew and kurt
            If std = 0.0 Then
                ' A zero standard deviation would make the standardized values divide by zero, so
                ' skewness and kurtosis are set to DUMMY_DOUBLE.
                skew = DUMMY_DOUBLE
                kurt = DUMMY_DOUBLE
            Else
                For i = 0 To gs_recnumber(j) - 1
                    ' Skewness and kurtosis are the means of the cubed and fourth-power
                    ' standardized values, using the population standard deviation. Nothing is
                    ' subtracted from the kurtosis, so normally distributed data gives about 3.
                    sum = sum + (((gs_data(i, j) - med) / std) ^ 3)
                    sum2 = sum2 + (((gs_data(i, j) - med) / std) ^ 4)
                Next i
                skew = sum / no
                kurt = sum2 / no
            End If
            gs_prim(j).no = no    'data number
            gs_prim(j).max = dmax    'maximum data value
            gs_prim(j).min = dmin    'minimum data value
            gs_prim(j).mean = med    'average
            gs_prim(j).median = median  'median
            gs_prim(j).range = dmax - dmin    'range
            gs_prim(j).var1 = var2        '分散
            gs_prim(j).var2 = var         'UB 分散（不偏推定量）
            gs_prim(j).std1 = std        '標準偏差
            gs_prim(j).std2 = std2        'UB 標準偏差
            gs_prim(j).skew = skew      'skewness
            gs_prim(j).kurt = kurt      'kurtosis
        Next j
        Return FUNCTION_SUCCEED

ErrorHandler:
        stat_primary = FUNCTION_ERR
        g_message = "計算に問題があります。(stat_primary)"
    End Function
    ''' <summary>
    ''' Computes the count, mean and unbiased variance of each variable, skipping blank and missing
    ''' cells. Because of that filtering it also works on positional or pairwise data. The results
    ''' go to gs_no, gs_mean and gs_var.
    ''' </summary>
    Public Function stat_mean() As Integer
        On Error GoTo ErrorHandler

        ReDim gs_no(gs_varnumber - 1)
        ReDim gs_mean(gs_varnumber - 1)
        ReDim gs_var(gs_varnumber - 1)

        Dim j As Integer
        Dim i As Integer
        Dim avg As Double
        Dim sum As Double
        Dim sum2 As Double
        Dim no As Integer
        Dim var As Double

        For j = 0 To gs_varnumber - 1
            sum = 0.0
            sum2 = 0.0
            no = 0
            For i = 0 To gs_recnumber(j) - 1
                If CStr(gs_data(i, j)) <> "" And CStr(gs_data(i, j)) <> g_missing Then
                    sum = sum + gs_data(i, j)
                    sum2 = sum2 + gs_data(i, j) ^ 2
                    no = no + 1
                End If
            Next i

            ' When a column has no valid cells, no is 0 and this Double division yields NaN rather
            ' than raising an error.
            avg = sum / no      '平均
            If no >= 2 Then
                ' This is (Σx² − n·mean²)/(n − 1). For the values 1, 2, 3 it gives 14/2 − 4 × 3/2
                ' = 1. With fewer than two values it is replaced by DUMMY_DOUBLE.
                var = (sum2 / (no - 1)) - (avg ^ 2) * no / (no - 1)      '分散
            Else
                var = DUMMY_DOUBLE        '０で除算のためデフォルト値と置換
            End If

            gs_no(j) = no      'data number
            gs_mean(j) = avg    'average
            gs_var(j) = var     'variance
        Next j
        stat_mean = FUNCTION_SUCCEED
        Exit Function
ErrorHandler:
        stat_mean = FUNCTION_ERR
        g_message = "Warning! (stat_mean)"
    End Function
    ''' <summary>
    ''' Fills gs_covar with the unbiased covariances and gs_correl with the Pearson correlations of
    ''' every pair of variables, and overwrites gs_mean with plain column means.
    ''' </summary>
    Public Function stat_correl() As Integer
        On Error GoTo ErrorHandler

        ReDim gs_covar(gs_varnumber - 1, gs_varnumber - 1)
        ReDim gs_correl(gs_varnumber - 1, gs_varnumber - 1)
        ReDim gs_mean(gs_varnumber - 1)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim recnum As Integer
        ' Every variable is read for gs_recnumber(0) rows, so the columns must be row-aligned and
        ' of equal length, as listwise loading produces.
        recnum = gs_recnumber(0)

        Dim sum As Double
        For i = 0 To gs_varnumber - 1
            sum = 0.0
            For j = 0 To recnum - 1
                sum = sum + gs_data(j, i)
            Next j
            gs_mean(i) = sum / recnum      '平均
        Next i

        For i = 0 To gs_varnumber - 1
            For j = 0 To gs_varnumber - 1
                sum = 0.0
                For k = 0 To recnum - 1
                    sum = sum + gs_data(k, i) * gs_data(k, j)
                Next k
                ' The covariance is (Σxy − n·mean_x·mean_y)/(n − 1). On the diagonal this is the
                ' unbiased variance.
                gs_covar(i, j) = sum / (recnum - 1) - gs_mean(i) * gs_mean(j) * recnum / (recnum - 1)      '共分散
            Next j
        Next i

        For i = 0 To gs_varnumber - 1
            For j = 0 To gs_varnumber - 1
                ' Each covariance is divided by the square root of the product of the two
                ' variances, so the diagonal comes out as 1.
                gs_correl(i, j) = (gs_covar(i, j)) / ((gs_covar(i, i) _
                                    * gs_covar(j, j)) ^ 0.5)      '相関係数
            Next j
        Next i
        stat_correl = FUNCTION_SUCCEED
        Exit Function
ErrorHandler:
        stat_correl = FUNCTION_ERR
        g_message = "Warning! (stat_correl)"
    End Function
    Public Function stat_rcorrel() As Integer
    End Function
    Public Function stat_pcorrel() As Integer
    End Function
    '##################################################################
    'その他の領域
    '##################################################################
    Public Function stat_scale(ByRef dmin As Double, ByRef dmax As Double) As Integer
        ' Picks a tick step from the order of magnitude of dmax − dmin, then aligns the axis start
        ' to a multiple of that step at or below dmin and extends the axis end to the first step
        ' at or above dmax. The results are stored in gs_div, gs_init and gs_end.
        On Error GoTo ErrorHandler

        Dim a, b, c As Double
        a = dmax - dmin
        ' A range no larger than G_ERROR is treated as flat, which gives b = 1, c = 1 and a step
        ' of 0.1 × 10 = 1.
        If a <= G_ERROR Then
            b = 1.0
            c = 1.0
        Else
            ' b is one more than the integer part of log10 of the range, so c = range / 10^b falls
            ' below 1 and measures how much of that power of ten the range fills.
            b = Int(Math.Log(a) / Math.Log(10) - g_err0) + 1.0
            c = a / 10 ^ b
        End If
        ' A range that fills at most a fifth of 10^b gets a finer step of 0.02 × 10^b. Otherwise
        ' the step is 0.1 × 10^b.
        If c <= 0.2 Then
            gs_div = 0.02 * 10 ^ b
        ElseIf c <= 0.05 Then
            gs_div = 0.05 * 10 ^ b
        Else
            gs_div = 0.1 * 10 ^ b
        End If
        ' The loop finds the first multiple of gs_div that reaches |dmin|, within the tolerance
        ' g_err0.
        a = Math.Abs(dmin)
        b = 0.0

        Do While ((a - b) + g_err0) > 0.0
            b = b + gs_div
        Loop
        ' For a non-negative minimum the code steps back one division so that the start does not
        ' exceed dmin. For example, dmin = 15 with a step of 10 reaches 20 and gives a start of
        ' 10. For dmin = −13 the start is −20.
        If dmin >= 0 Then
            gs_init = b - gs_div
        Else
            gs_init = -b
        End If
        a = gs_init
        ' The axis end is the first step at or above dmax. For example, a start of 0, a step of 10
        ' and dmax = 37 give an end of 40.
        Do While a < dmax
            a = a + gs_div
        Loop
        gs_end = a
        Return FUNCTION_SUCCEED
ErrorHandler:
        stat_scale = FUNCTION_ERR
        g_message = "Graph Scale Warning! (stat_scale)"
    End Function
    ''' <summary>
    ''' Chooses a histogram bin width and a starting edge from the data range and the number of
    ''' values. It sets gs_div and gs_init but not gs_end.
    ''' </summary>
    Public Function stat_histscale(dmin As Double, dmax As Double, dnum As Integer) As Integer
        On Error GoTo ErrorHandler

        Dim a As Double
        Dim b As Double
        Dim c As Double
        Dim d As Double
        Dim e As Double
        ' A single value or a zero range jumps to the error handler and returns FUNCTION_ERR with
        ' a warning.
        If (dnum = 1) Or (dmax = dmin) Then GoTo ErrorHandler
        a = Math.Abs(dmax - dmin)
        ' The number of bins is the square root of the count, capped at 30. For example, 100
        ' values give 10 bins, so the raw width c is the range divided by 10.
        b = dnum ^ 0.5
        If b > 30 Then
            b = 30
        End If
        c = a / b
        ' d is one more than the integer part of log10 of the raw width. e then compares the whole
        ' range, not the width, against 10^d to choose between a width of 0.5 × 10^d and 10^d.
        d = Int(Math.Log(c) / Math.Log(10) - g_err0) + 1.0
        e = a / 10 ^ d
        If e <= 2.0 Then
            gs_div = 0.5 * 10 ^ d
        Else
            gs_div = 10 ^ d
        End If
        a = Math.Abs(dmin)
        d = 0.0

        Do While ((a - d) + g_err0) > 0.0
            d = d + gs_div
        Loop
        ' The starting edge is aligned the same way as in stat_scale: one step below the first
        ' multiple that reaches a non-negative dmin, or the negated multiple when dmin is
        ' negative.
        If dmin >= 0 Then
            gs_init = d - gs_div
        Else
            gs_init = -d
        End If
        Return (FUNCTION_SUCCEED)

ErrorHandler:
        stat_histscale = FUNCTION_ERR
        g_message = "Graph Scale Warning! (stat_histscale)"
    End Function
    Public Function set_correl(ByRef mode As Integer) As Integer
    End Function

    ''' <summary>
    ''' One set of summary values per variable, filled by stat_primary. var1 and std1 divide by n,
    ''' while var2 and std2 divide by n − 1. Values that cannot be computed hold DUMMY_DOUBLE.
    ''' </summary>
    Public Structure StatPrim
        Public no As Integer
        Public max As Double
        Public min As Double
        Public mean As Double
        Public median As Double
        Public range As Double
        Public var1 As Double
        Public var2 As Double
        Public std1 As Double
        Public std2 As Double
        Public skew As Double
        Public kurt As Double
    End Structure

End Module

Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic

Module Mutil
    ''' <summary>
    ''' Sentinel that many Double functions here return when input is rejected or an error is
    ''' trapped; pt_dist and vt_dist compare against it to pass a failure on. DUMMY_DOUBLE has the
    ''' same value.
    ''' </summary>
    Public Const G_DATAERROR As Double = -9.99999999E+99
    Public Const DUMMY_DOUBLE As Double = G_DATAERROR
    Public Const FUNCTION_SUCCEED As Integer = 0
    Public Const FUNCTION_ERR As Integer = 1
    ''' <summary>
    ''' Relative tolerance: mat_det and mat_inv scale it by the mean absolute entry, and mat_tri by
    ''' the mean of the first row, to decide when a pivot counts as zero; vchi2_dist also uses it to
    ''' stop its bisection.
    ''' </summary>
    Public Const G_ERROR As Double = 0.000000000001
    Public Const G_PINUMBER As Double = 3.14159265359
    Public Const G_ENUMBER As Double = 2.718281828459 '自然対数の底
    ''' <summary>
    ''' Capacity of the calculation stack checked in push, and the largest denominator rep_piexp
    ''' lets dec_to_frac try.
    ''' </summary>
    Public Const G_MAXPAGE As Integer = 100
    ''' <summary>
    ''' dec_to_frac gives up on fractions and returns six-decimal text when asked to try more
    ''' denominators than this.
    ''' </summary>
    Public Const G_MAXROW As Integer = 10000
    Public Const G_MAXCOL As Integer = 256
    Public Const G_MAXNO As Integer = 30000
    ''' <summary>
    ''' Shared absolute tolerance read by gamma, igen_vector2, dec_to_frac, repdecimal and others;
    ''' no routine in this module assigns it, so their results depend on the value it holds when
    ''' they are called.
    ''' </summary>
    Public g_err0 As Double
    Public dx As Double
    ''' <summary>
    ''' Operand stack for valexp2. It is declared with indices 0 to 100, but push refuses once sp
    ''' reaches G_MAXPAGE, so at most 100 values are held.
    ''' </summary>
    Private stack(100) As Double
    ''' <summary>
    ''' Number of values on the stack, which is also the next free slot; valexp2 resets it to 0
    ''' before each evaluation.
    ''' </summary>
    Private sp As Integer
    ''' <summary>
    ''' op_number is the last valid index of op; both are rebuilt on every readstr call.
    ''' </summary>
    Private op_number As Integer
    Private op() As String
    ''' <summary>
    ''' ndword stays 0 and defword empty until set_defword runs.
    ''' </summary>
    Private ndword As Integer
    Private defword() As String
    Public maxloop As Integer
    Public looperror As Double

    'ガンマ関数
    Public Function gamma(ByRef x As Double) As Double
        On Error GoTo L0
        Dim ki, i As Double
        If x < 0 Then
            gamma = G_DATAERROR
            Exit Function
        End If
        ' Only whole and half-whole x are handled. The routine starts from Γ(1) = 1 or Γ(1/2) = √π
        ' and multiplies by x - 1, x - 2, … while the factor stays above g_err0. x = 4 gives 3·2·1
        ' = 6, and x = 2.5 gives 1.5·0.5·√π ≈ 1.329. Other fractional parts, such as 0.3, return
        ' G_DATAERROR.
        i = x - Int(x)
        If i = 0 Then
            ki = 1#
        ElseIf i <= 0.5 + g_err0 And i >= 0.5 - g_err0 Then
            ki = 1.7724538509055743
        Else
            gamma = G_DATAERROR
            Exit Function
        End If
        ' The multiplication loop starts at x - 1. For x = 0.5, i begins at -0.5, the loop body
        ' never runs, and √π is returned unchanged.
        i = x - 1
        Do While i > g_err0
            ki = ki * i
            i = i - 1
        Loop
        gamma = ki
        Exit Function
L0:
        gamma = G_DATAERROR
    End Function

    'Newton-Raphson法による固有値/固有ベクトルの計算
    '行列の大きい固有値と固有ベクトルを求める
    Public Function igen_vector1(ByRef matrix(,) As Double,
    ByVal col As Integer,
    ByRef ival As Double,
    ByRef ivec() As Double) As Integer
        On Error GoTo L0
        Dim loopmax, iloop, ifl1, ifc As Integer
        Dim val0, norm, err0 As Double
        Dim loop1, i As Integer, j
        Dim x0(), x1(), y1() As Double
        ' x0 holds the current estimate, x1 the previous one for the convergence test, and y1 the
        ' product matrix·x0. ivec is only written into, so the caller must size it to at least col
        ' entries.
        ReDim x0(col - 1)
        ReDim x1(col - 1)
        ReDim y1(col - 1)
        err0 = 0.000001
        loopmax = 100000
        Call Randomize(0.0)
        ' Every starting component lies in [0.1, 0.9), so no coordinate starts at zero.
        For i = 0 To col - 1
            x0(i) = 0.1 + 0.8 * Rnd()
        Next i
        iloop = 0
        Do
            ifl1 = 0
            For i = 0 To col - 1
                x1(i) = x0(i)
                y1(i) = 0.0
                For j = 0 To col - 1
                    y1(i) = y1(i) + matrix(i, j) * x0(j)
                Next j
            Next i
            ' Picks the component of largest magnitude; a later component also takes over when it
            ' equals val0 and is not negative.
            val0 = System.Math.Abs(y1(0))
            ifc = 0
            For i = 1 To col - 1
                If val0 < System.Math.Abs(y1(i)) Or val0 = y1(i) Then
                    val0 = System.Math.Abs(y1(i))
                    ifc = i
                End If
            Next i
            loop1 = ifc
            ' norm keeps the sign of the chosen component, so a dominant negative eigenvalue comes
            ' back negative in ival.
            norm = y1(loop1)
            ' Dividing by the chosen component makes that entry exactly 1. The loop stops only
            ' when every component moved by at most err0 since the last pass.
            For i = 0 To col - 1
                x0(i) = y1(i) / y1(loop1)
                If System.Math.Abs(x1(i) - x0(i)) > err0 Then
                    ifl1 = 1
                End If
            Next i
            If ifl1 = 0 Then
                Exit Do
            End If
            ' After loopmax passes without convergence, the function returns 0 and leaves ival and
            ' ivec as they were.
            If iloop >= loopmax Then
                igen_vector1 = 0
                Exit Function
            End If
            iloop = iloop + 1
        Loop
        ' Example: for [[2,0],[0,1]] the vector settles at (1, 0), y1 = (2, 0), so ival = 2 and
        ' ivec becomes (1, 0) after scaling.
        ival = norm

        Dim rt As Double
        rt = 0.0
        ' Rescales the converged vector to unit Euclidean length before copying it out.
        For i = 0 To col - 1
            rt = rt + x0(i) ^ 2
        Next i
        For i = 0 To col - 1
            ivec(i) = x0(i) / System.Math.Sqrt(rt)
        Next i
        ' -1 means success and 0 failure; igen_vector2, mat_inv and mat_tri follow the same
        ' convention.
        igen_vector1 = -1
        Exit Function
L0:
        g_message = "固有値の計算に問題があります。(igen_vector1)"
        igen_vector1 = 0
    End Function

    'Jacobi法による固有値/固有ベクトルの計算
    '(length and orthogonal property of the eigenvectors)
    Public Function igen_vector2(ByRef matrix(,) As Double,
    ByRef col As Integer,
    ByRef ival() As Double,
    ByRef ivec(,) As Double) As Integer
        On Error GoTo L0
        ' A 1×1 matrix is its own eigenvalue with eigenvector 1, so no rotations are needed.
        If col = 1 Then
            ival(0) = matrix(0, 0)
            ivec(0, 0) = 1.0
            igen_vector2 = -1
            Exit Function
        End If

        Dim amat(col - 1, col - 1), small, sum, t, c, s As Double
        Dim cc, d0, d1, d2, bb, L, u1, u2 As Double
        Dim i, j, mx, my, mm, nn As Integer
        Dim ifl1 As Integer
        Dim bmat(col - 1, col - 1), axmax As Double
        Dim loop1 As Integer

        ' amat is a working copy that the rotations reduce toward diagonal form; bmat starts as
        ' the identity and gathers every rotation, so its columns end up as the eigenvectors.
        sum = 0.0
        For i = 0 To col - 1
            For j = 0 To col - 1
                amat(i, j) = matrix(i, j)
                If i = j Then bmat(i, j) = 1.0 Else bmat(i, j) = 0.0
                sum = sum + System.Math.Abs(amat(i, j))
            Next j
        Next i
        ' small is the mean absolute entry times g_err0; off-diagonal entries below it count as
        ' zero.
        small = (sum / (col * col)) * g_err0
        ' Budget of ten rotations per off-diagonal pair; for col = 3 that is 10·3 = 30 rotations.
        loop1 = 10 * (col * col - col) / 2

        ifl1 = 0
        For i = 0 To loop1 - 1
            axmax = 0.0
            ' Only the upper triangle is scanned, so the input is taken as symmetric; a later
            ' entry replaces the current maximum only when it is larger by more than small.
            For mx = 0 To col - 1
                For my = mx + 1 To col - 1
                    L = System.Math.Abs(amat(mx, my))
                    If L > axmax + small Then
                        axmax = L
                        mm = mx
                        nn = my
                    End If
                Next my
            Next mx
            ' Convergence: the largest remaining off-diagonal entry is below small.
            If axmax < small Then
                ifl1 = 1
                Exit For
            End If

            'transfer matrix for turning
            u1 = amat(mm, mm)
            u2 = amat(nn, nn)
            bb = amat(mm, nn)
            ' t is the rotation's tangent. Because |bb| is at least small here, d1 exceeds |L| and
            ' L + d1 stays positive. For [[2,1],[1,2]]: L = 0, d1 = 2, t = 1, c = s = 1/√2.
            L = u1 - u2
            d1 = System.Math.Sqrt(L * L + 4 * bb * bb)
            t = 2 * bb / (L + d1)
            c = 1 / System.Math.Sqrt(1 + t * t)
            s = c * t
            ' Rotates columns mm and nn of bmat, and the rows and columns of amat outside the
            ' pivot pair, writing both halves so amat stays symmetric.
            For j = 0 To col - 1
                d0 = bmat(j, mm)
                d1 = bmat(j, nn)
                bmat(j, mm) = d0 * c + d1 * s
                bmat(j, nn) = -d0 * s + d1 * c
                If j <> mm And j <> nn Then
                    d0 = amat(j, mm)
                    d1 = amat(j, nn)
                    amat(j, mm) = d0 * c + d1 * s
                    amat(j, nn) = -d0 * s + d1 * c
                    amat(mm, j) = amat(j, mm)
                    amat(nn, j) = amat(j, nn)
                End If
            Next j

            'new matrix elements
            d2 = 2 * bb * s * c
            cc = s * s
            d0 = c * c
            ' New pivot diagonal entries; in the 2×2 example above they become 2·0.5 + 2·0.5 + 1 =
            ' 3 and 1 + 1 - 1 = 1. The pivot pair is set to exactly 0 rather than computed.
            amat(mm, mm) = u1 * d0 + u2 * cc + d2
            amat(nn, nn) = u1 * cc + u2 * d0 - d2
            amat(mm, nn) = 0.0
            amat(nn, mm) = 0.0
        Next i

        ' Eigenvalues come out in diagonal order, unsorted; column j of ivec belongs to ival(j).
        For i = 0 To col - 1
            ival(i) = amat(i, i)
        Next i
        For j = 0 To col - 1
            For i = 0 To col - 1
                ivec(i, j) = bmat(i, j)
            Next i
        Next j
        ' Entries smaller than g_err0 in magnitude are reset to exactly 0 in both outputs.
        For i = 0 To col - 1
            For j = 0 To col - 1
                If System.Math.Abs(ivec(i, j)) < g_err0 Then
                    ivec(i, j) = 0.0
                End If
            Next j
            If System.Math.Abs(ival(i)) < g_err0 Then
                ival(i) = 0.0
            End If
        Next i
        amat = Nothing
        bmat = Nothing
        ' Only a converged run returns -1. Otherwise control falls through to L0, so the result is
        ' 0 and g_message is set, while ival and ivec already hold the last state.
        If ifl1 = 1 Then
            igen_vector2 = -1
            Exit Function
        End If
L0:
        g_message = "固有値の計算に問題があります。(igen_vector2)"
        igen_vector2 = 0
    End Function

    '行列式の評価
    Public Function mat_det(ByRef matrix(,) As Double,
    ByRef col As Integer) As Double
        On Error GoTo L0
        Dim maxrow As Integer
        Dim bmat(col - 1, col - 1) As Double
        Dim small, sum, det As Double
        Dim sing_flag As Integer
        Dim tempv() As Double
        ReDim tempv(col - 1)
        Dim i, j, k As Integer
        Dim temp As Double
        ' Works on the copy bmat, so the caller's matrix is not changed. The sum feeds small, e.g.
        ' a 2×2 matrix whose absolute entries add to 4 gives 4/4 · 1e-12 = 1e-12.
        sum = 0.0
        For i = 0 To col - 1
            For k = 0 To col - 1
                bmat(i, k) = matrix(i, k)
                sum = sum + System.Math.Abs(bmat(i, k))
            Next k
        Next i
        small = sum / (col * col) * G_ERROR
        det = 1.0
        sing_flag = 0
        For i = 0 To col - 1
            ' Partial pivoting: the row with the largest magnitude in column i becomes the pivot
            ' row.
            maxrow = i
            For j = i + 1 To col - 1
                If System.Math.Abs(bmat(j, i)) > System.Math.Abs(bmat(maxrow, i)) Then maxrow = j
            Next j
            If System.Math.Abs(bmat(maxrow, i)) > small Then
                ' The swap negates the incoming pivot row, which makes up for the sign change a
                ' row swap causes in the determinant. Columns left of i are skipped because they
                ' are never read again. Example: [[0,1],[1,0]] becomes [[-1,0],[0,1]], so det =
                ' -1.
                If maxrow <> i Then
                    For j = i To col - 1
                        tempv(j) = bmat(i, j)
                        bmat(i, j) = -bmat(maxrow, j)
                        bmat(maxrow, j) = tempv(j)
                    Next j
                End If
                ' Elimination updates only columns after i; bmat(j, i) keeps its value and serves
                ' as the multiplier throughout the inner loop.
                temp = bmat(i, i)
                For j = i + 1 To col - 1
                    For k = i + 1 To col - 1
                        bmat(j, k) = bmat(j, k) - bmat(i, k) * bmat(j, i) / bmat(i, i)
                    Next k
                Next j
                det = det * temp
            Else
                ' A pivot no larger than small marks the matrix singular, and the result is 0.0,
                ' not G_DATAERROR.
                sing_flag = 1
            End If
            If sing_flag = 1 Then
                Exit For
            End If
        Next i
        bmat = Nothing
        If sing_flag <> 1 Then
            mat_det = det
        Else
            mat_det = 0.0
        End If
        Exit Function
' Runtime errors give G_DATAERROR rather than 0.
L0:
        g_message = "行列式の計算に問題があります。(mat_det)"
        mat_det = G_DATAERROR
    End Function

    Public Function mat_inv(ByRef matrix(,) As Double,
    ByRef col As Integer,
    ByRef revmat(,) As Double) As Integer
        On Error GoTo L0

        Dim bmat(,) As Double
        Dim small, sum As Double
        Dim sing_flag As Integer
        Dim tempv() As Double
        ReDim tempv(col - 1)
        Dim i, j, k, maxrow As Integer
        Dim temp As Double
        ReDim bmat(col - 1, col - 1)

        ' revmat starts as the identity and receives every row operation applied to bmat; the
        ' caller must size it col × col.
        sum = 0.0
        For i = 0 To col - 1
            For k = 0 To col - 1
                bmat(i, k) = matrix(i, k)
                If i = k Then
                    revmat(i, k) = 1.0
                Else
                    revmat(i, k) = 0.0
                End If
                sum = sum + System.Math.Abs(bmat(i, k))
            Next k
        Next i
        small = sum / (col * col) * G_ERROR

        sing_flag = 0
        For i = 0 To col - 1
            maxrow = i
            For j = i + 1 To col - 1
                If System.Math.Abs(bmat(j, i)) > System.Math.Abs(bmat(maxrow, i)) Then maxrow = j
            Next j
            If System.Math.Abs(bmat(maxrow, i)) > small Then
                ' Whole rows are swapped in both matrices, since every column of revmat matters.
                If maxrow <> i Then
                    For j = 0 To col - 1
                        tempv(j) = bmat(i, j)
                        bmat(i, j) = bmat(maxrow, j)
                        bmat(maxrow, j) = tempv(j)
                    Next j
                    For j = 0 To col - 1
                        tempv(j) = revmat(i, j)
                        revmat(i, j) = revmat(maxrow, j)
                        revmat(maxrow, j) = tempv(j)
                    Next j
                End If
                ' Gauss–Jordan step: the pivot row is divided by the pivot, then column i is
                ' cleared from every other row, above and below. bmat ends as the identity and
                ' revmat as the inverse; for [[2,0],[0,4]] revmat becomes [[0.5,0],[0,0.25]].
                temp = bmat(i, i)
                For j = 0 To col - 1
                    revmat(i, j) = revmat(i, j) / temp
                    bmat(i, j) = bmat(i, j) / temp
                Next j
                For j = 0 To col - 1
                    If j <> i Then
                        temp = bmat(j, i)
                        For k = 0 To col - 1
                            revmat(j, k) = revmat(j, k) - revmat(i, k) * temp
                            bmat(j, k) = bmat(j, k) - bmat(i, k) * temp
                        Next k
                    End If
                Next j
            Else
                sing_flag = 1
            End If
            If sing_flag = 1 Then
                Exit For
            End If
        Next i
        tempv = Nothing
        bmat = Nothing
        ' Success returns -1. A singular matrix falls through to L0 and returns 0 with g_message
        ' set, leaving revmat partly transformed.
        If sing_flag <> 1 Then
            mat_inv = -1
            Exit Function
        End If
L0:
        g_message = "逆行列の計算に問題があります。(mat_inv)"
        mat_inv = 0
    End Function

    '正定値対象行列(正方行列)の三角分解
    Public Function mat_tri(ByRef matrix(,) As Double,
    ByRef col As Integer,
    ByRef trimat(,) As Double) As Integer
        On Error GoTo L0

        Dim i, j, k As Integer
        Dim sum, small As Double
        ' trimat starts as the identity; each lower entry is then computed and each upper entry
        ' cleared.
        For i = 0 To col - 1
            For j = 0 To col - 1
                If i = j Then
                    trimat(i, j) = 1.0
                Else
                    trimat(i, j) = 0.0
                End If
            Next j
        Next i
        ' The threshold uses only the first row: mean absolute value of row 0 times G_ERROR.
        sum = 0.0
        For i = 0 To col - 1
            sum = sum + System.Math.Abs(matrix(0, i))
        Next i
        sum = sum / col
        small = sum * G_ERROR

        ' Row-by-row triangular decomposition reading only the lower triangle of matrix: diagonal
        ' = √(a_ii - Σ L_ik²), off-diagonal = (a_ij - Σ L_ik·L_jk) / L_jj. Example: [[4,2],[2,5]]
        ' gives L = [[2,0],[1,2]], since 2·2 = 4, 2·1 = 2 and 1 + 4 = 5.
        For i = 0 To col - 1
            For j = 0 To i
                If i = j Then
                    sum = 0.0
                    For k = 0 To j - 1
                        sum = sum + trimat(i, k) * trimat(i, k)
                    Next k
                    trimat(i, j) = System.Math.Sqrt(matrix(i, j) - sum)
                Else
                    sum = 0.0
                    For k = 0 To j - 1
                        sum = sum + trimat(i, k) * trimat(j, k)
                    Next k
                    ' A diagonal element below small would make the division unstable, so the
                    ' function stops with 0.
                    If System.Math.Abs(trimat(j, j)) < small Then
                        mat_tri = 0
                        Exit Function
                    End If
                    trimat(i, j) = (matrix(i, j) - sum) / trimat(j, j)
                    trimat(j, i) = 0.0
                End If
            Next j
        Next i
        mat_tri = -1
        Exit Function
L0:
        g_message = "三角行列の計算に問題があります。(mat_tri)"
        mat_tri = 0
    End Function

    '標準正規分布の正確な計算法(累積分布関数計算法)
    Public Function pnorm_dist(ByRef u As Double) As Double
        On Error GoTo L0
        Dim b0, b1, b2, b3, b4, b5 As Double
        Dim x, tt As Double
        b0 = 0.049867347
        b1 = 0.0211410061
        b2 = 0.0032776263
        b3 = 0.0000380036
        b4 = 0.0000488906
        b5 = 0.000005383
        ' The polynomial is taken in |u| and the sign handled afterwards: u = 0 gives 1^-16 / 2 =
        ' 0.5, u ≥ 0 returns the upper-tail area tt, and u < 0 returns 1 - tt.
        x = System.Math.Abs(u)
        ' Huge arguments short-circuit to the limiting tail values instead of raising the
        ' polynomial to the -16th power.
        If u > 1.0E+50 Then
            pnorm_dist = 0.0
            Exit Function
        ElseIf u < -1.0E+50 Then
            pnorm_dist = 1.0
            Exit Function
        End If
        tt = _
          (1.0 + b0 * x + b1 * (x ^ 2) + b2 * (x ^ 3) + b3 * (x ^ 4) + b4 * (x ^ 5) + b5 * (x ^ 6)) _
          ^ (-16) / 2.0
        If u >= 0 Then
            pnorm_dist = tt
        Else
            pnorm_dist = 1.0 - tt
        End If
        Exit Function
L0:
        g_message = "確率の計算に問題があります。(pnorm_dist)"
        pnorm_dist = G_DATAERROR
    End Function

    '標準正規分布の両側検定の値の計算
    Public Function vnorm_dist(ByRef al As Double) As Double
        On Error GoTo L0
        Const a0 As Double = 1.570796288
        Const a1 As Double = 0.03706987906
        Const a2 As Double = -0.0008364353589
        Const a3 As Double = -0.0002250947176
        Const a4 As Double = 0.000006841218299
        Const a5 As Double = 0.000005824238515
        Const a6 As Double = -0.00000104527497
        Const a7 As Double = 0.00000008360937017
        Const a8 As Double = -0.000000003231081277
        Dim b, w, y As Double
        ' al must lie strictly between 0 and 1; the bounds themselves go to L0 and give
        ' G_DATAERROR.
        If al >= 1.0 Or al <= 0.0 Then GoTo L0
        ' b is the smaller tail, so w = -ln(4b(1-b)) is never negative and is 0 at al = 0.5, where
        ' the result is 0.
        If al <= 0.5 Then
            b = al
        Else
            b = 1.0 - al
        End If
        w = -System.Math.Log(4.0 * b * (1.0 - b))
        y = a0 + a1 * w + a2 * (w ^ 2) + a3 * (w ^ 3) + a4 * (w ^ 4) +
          a5 * (w ^ 5) + a6 * (w ^ 6) + a7 * (w ^ 7) + a8 * (w ^ 8)
        ' The sign follows pnorm_dist's upper-tail convention: al below 0.5 yields a positive
        ' point and al above 0.5 a negative one.
        If al <= 0.5 Then
            vnorm_dist = System.Math.Sqrt(w * y)
        Else
            vnorm_dist = -System.Math.Sqrt(w * y)
        End If
        Exit Function
L0:
        g_message = "統計値の計算に問題があります。(vnorm_dist)"
        vnorm_dist = G_DATAERROR
    End Function

    'カイ2乗分布の確率の計算(0<df<=2000) 参考:岩波-数表
    Public Function pchi2_dist(
    ByRef df As Integer,
    ByRef chi2 As Double) As Double
        On Error GoTo L0
        If df <= 0 Or chi2 < 0 Then GoTo L0
        Dim i, j As Integer
        Dim sum1, sum2, sum4, tt, dff As Double
        ' Even df uses the closed sum (1 + χ²/2 + (χ²)²/(2·4) + …)·e^(-χ²/2) with sum2 = 2·4·…·i.
        ' df = 2 leaves sum1 = 1, so χ² = 2 gives e^-1 ≈ 0.368.
        If df <= 40 Then
            If df Mod 2 = 0 Then
                sum1 = 1.0
                For i = 2 To df - 2 Step 2
                    sum2 = 1.0
                    For j = 2 To i Step 2
                        sum2 = sum2 * j
                    Next j
                    sum1 = sum1 + (chi2 ^ (i / 2#)) / sum2
                Next i
                pchi2_dist = sum1 * System.Math.Exp(-chi2 / 2.0)
            Else
                sum1 = 0.0
                For i = 1 To df - 2 Step 2
                    sum2 = 1.0
                    For j = 3 To i Step 2
                        sum2 = sum2 * j
                    Next j
                    sum1 = sum1 + (chi2 ^ (i / 2.0)) / sum2
                Next i
                tt = System.Math.Sqrt(chi2)
                sum4 = pnorm_dist(tt)
                pchi2_dist = sum4 * 2.0 + System.Math.Sqrt(2.0 / G_PINUMBER) * System.Math.Exp(-chi2 / 2.0) * sum1
            End If
            '  ref.Dod.森北 ハンドブック 応用数学 P125
        Else
            ' Above 40 degrees of freedom a cube-root normal approximation is used. Example: df =
            ' 50, χ² = 50 gives tt = bb/√bb = √(2/450) ≈ 0.0667 and a probability near 0.47.
            Dim bb As Double
            dff = df
            bb = 2.0 / 9.0 / dff
            tt = Math.Pow((chi2 / dff), 1.0 / 3.0)
            tt = (tt - (1.0 - bb)) / System.Math.Sqrt(bb)
            sum4 = pnorm_dist(tt)
            pchi2_dist = sum4
        End If
        Exit Function
L0:
        g_message = "確率の計算に問題があります。(pchi2_dist)"
        pchi2_dist = G_DATAERROR
    End Function

    'カイ2乗検定の値の計算
    Public Function vchi2_dist(
    ByRef df As Integer,
    ByRef al As Double) As Double
        On Error GoTo L0
        If df <= 0 Or al > 1.0 Or al < 0.0 Then GoTo L0
        Dim tt As Double
        ' df = 1: the two tails of a normal split al, so the point for al/2 is squared; al = 0.05
        ' gives about 1.96² ≈ 3.84.
        If df = 1 Then
            tt = al / 2.0
            tt = vnorm_dist(tt)
            vchi2_dist = tt * tt
        ElseIf df = 2 Then
            vchi2_dist = -2.0 * System.Math.Log(al)
        ElseIf df >= 3 Then
            ' Bisection over tt in (0,1) with χ² = 1/tt - 1, which maps tt = 0.5 to 1 and tt near
            ' 0 to very large values. pchi2_dist falls as χ² grows, so it rises with tt; a
            ' probability below al therefore moves the lower bound up.
            Dim cr, L, R, C, A, err0 As Double
            L = 0.0
            R = 1.0
            tt = 0.5
            cr = 1.0
            err0 = System.Math.Abs(tt) * G_ERROR
            ' err0 is fixed at 0.5·G_ERROR from the starting tt. If the probability equals al
            ' exactly, neither bound moves, tt repeats, and the loop ends.
            Do While System.Math.Abs(cr - tt) > err0
                cr = tt
                C = ((1.0 / tt) - 1.0)
                A = pchi2_dist(df, C)
                If A < al Then
                    L = tt
                ElseIf A > al Then
                    R = tt
                End If
                tt = (L + R) / 2.0
            Loop
            vchi2_dist = 1.0 / tt - 1.0
        End If
        Exit Function
L0:
        g_message = "統計値の計算に問題があります。(vchi2_dist)"
        vchi2_dist = G_DATAERROR
    End Function

    'F分布の確率の計算
    Public Function pf_dist(
    ByRef df1 As Integer,
    ByRef df2 As Integer,
    ByRef vl As Double) As Double
        On Error GoTo L1
        '(ref.Dod. 森北 ハンドブック 応用数学 p.123,ref.S.K.Ramasubramanian
        'Computer Journal p.352)
        Dim v1, v2 As Double
        v1 = df1
        v2 = df2
        If df1 <= 0 Or df2 <= 0 Or vl < 0.0 Then
            pf_dist = G_DATAERROR
            Exit Function
        End If
        Dim A, B, C, x, sum1, sum2, sum3, sum4 As Double
        Dim i, j, k, m As Integer
        ' x = v2 / (vl·v1 + v2) lies in (0, 1]; vl = 0 gives x = 1.
        x = v2 / (vl * v1 + v2)
        A = 1.0 - 2.0 * System.Math.Atan(System.Math.Sqrt((1.0 - x) / x)) / G_PINUMBER
        B = System.Math.Sqrt(x)
        C = 1.0 - System.Math.Sqrt(1.0 - x)
        sum1 = x
        sum2 = (System.Math.Sqrt(x * (1.0 - x))) / G_PINUMBER
        sum3 = (System.Math.Sqrt(x) * (1.0 - x)) / 2.0
        sum4 = (x * System.Math.Sqrt(1.0 - x)) / 2.0
        Dim data1 As Double
        ' The parities of df1 and df2 pick the starting value and the first series term. For
        ' positive degrees of freedom Mod 2 is 0 or 1, so the Else branch cannot be reached.
        j = df1 Mod 2
        k = df2 Mod 2
        If j = 0 And k = 0 Then
            pf_dist = sum1
            data1 = x * (1.0 - x)
        ElseIf j = 0 And k = 1 Then
            pf_dist = B
            data1 = sum3
        ElseIf j = 1 And k = 0 Then
            pf_dist = C
            data1 = sum4
        ElseIf j = 1 And k = 1 Then
            pf_dist = A
            data1 = sum2
        Else
            GoTo L1
        End If
        ' The first loop adds terms using m = 2 - k. After it ends, i equals df1 for either parity
        ' (the loop variable stops two past df1 - 2, or stays at its start df1 when the loop is
        ' skipped), and the second loop's (i + m) uses that value.
        i = 2 - j
        m = 2 - k
        For i = 2 - j To df1 - 2 Step 2
            pf_dist = pf_dist + (2.0 * data1) / i
            data1 = ((i + m) * (1.0 - x) * data1) / i
        Next i
        For m = 2 - k To df2 - 2 Step 2
            pf_dist = pf_dist - (2.0 * data1) / m
            data1 = ((i + m) * x * data1) / m
        Next m
        ' Example: df1 = df2 = 2 leaves both loops empty and returns x = 1/(1 + vl), so vl = 1
        ' gives 0.5.
        Exit Function
L1:
        g_message = "確率の計算に問題があります。(pf_dist)"
        pf_dist = G_DATAERROR
    End Function

    'F分布の検定の値の計算
    Public Function vf_dist(
    ByRef df1 As Integer,
    ByRef df2 As Integer,
    ByRef al As Double) As Double
        On Error GoTo L0
        Dim v1, v2 As Double
        v1 = df1
        v2 = df2
        If al < 0.0 Or al > 1.0 Or df1 <= 0 Or df2 <= 0 Then GoTo L0
        ' With both df above 30, a closed-form normal approximation is used: u1 = vnorm_dist(al)
        ' feeds b, c and d, and the ratio is cubed.
        If df1 > 30 And df2 > 30 Then
            Dim a1, a2, b, c, d, e, u1 As Double
            a1 = 0.2222222222222222 / v1
            a2 = 0.2222222222222222 / v2
            u1 = vnorm_dist(al)
            b = (1.0 - a1) * (1.0 - a2)
            c = u1 * System.Math.Sqrt((1.0 - a1) * (1.0 - a1) * a2 +
              (1.0 - a2) * (1.0 - a2) * a1 - (a1 * a2 * u1 * u1))
            d = (1.0 - a2) * (1.0 - a2) - (a2 * u1 * u1)
            e = (b + c) / d
            vf_dist = e ^ 3.0
        Else
            ' Bisection over a in (0,1) with F = v2(1-a)/(v1·a); a = 0.5 with df1 = df2 gives F =
            ' 1. pf_dist falls as F grows, so it rises with a, and a probability below al raises
            ' the lower bound. The loop stops when a moves by less than 1e-11 times a.
            Dim a, L, R, C, Y, pv As Double
            L = 0.0
            R = 1.0
            a = 0.5
            C = 1.0
            Do While System.Math.Abs(a - C) > System.Math.Abs(a) * 0.00000000001
                C = a
                Y = (v2 * (1.0 - a)) / v1 / a
                pv = pf_dist(df1, df2, Y)
                If pv < al Then L = a
                If pv > al Then R = a
                a = (L + R) / 2.0
            Loop
            vf_dist = (v2 * (1.0 - a)) / v1 / a
        End If
        Exit Function
L0:
        g_message = "統計値の計算に問題があります。(vf_dist)"
        vf_dist = G_DATAERROR
    End Function

    'スチューデントt分布の確率の計算
    Public Function pt_dist(
    ByRef df As Integer,
    ByRef t As Double) As Double
        On Error GoTo L1
        If df < 1 Then GoTo L1
        Dim df1, df2 As Integer
        Dim pf As Double
        df1 = 1
        df2 = df
        ' An F value with df1 = 1 equal to t² gives the two-sided probability, which is halved and
        ' given to the side of t's sign. At t = 0, x = 1 makes pf_dist return 1 for either parity,
        ' so the result is 0.5.
        pf = pf_dist(df1, df2, t * t)
        If (pf = G_DATAERROR) Then GoTo L1
        If (t >= 0.0) Then
            pt_dist = (pf / 2.0)
        Else
            pt_dist = 1.0 - (pf / 2.0)
        End If
        Exit Function
L1:
        g_message = "確率の計算に問題があります。(pt_dist)"
        pt_dist = G_DATAERROR
    End Function

    'スチューデントt分布の検定の値の計算
    Public Function vt_dist(
    ByRef df As Integer,
    ByRef al As Double) As Double
        On Error GoTo L1
        Dim i As Integer
        Dim x, sum1 As Double
        Dim t(5) As Double
        Dim dff As Double
        dff = df
        If df < 0 Or al < 0.0 Or al > 1.0 Then GoTo L1
        x = vnorm_dist(al)
        If x = G_DATAERROR Then GoTo L1
        ' Expansion of the normal point x in powers of 1/df, summed as t(0) + t(1)/df + … +
        ' t(5)/df⁵. At al = 0.5, x = 0 and every term vanishes, so the result is 0.
        t(0) = x
        t(1) = (x ^ 3 + x) / 4.0
        t(2) = ((x ^ 5) * 5.0 + (x ^ 3) * 16.0 + x * 3.0) / 32.0 / 3.0
        t(3) = ((x ^ 7) * 3.0 + (x ^ 5) * 19.0 + (x ^ 3) * 17.0 - x * 15.0) / 128.0 / 3.0
        t(4) = ((x ^ 9) * 79.0 + (x ^ 7) * 776.0 + (x ^ 5) * 1482.0 - (x ^ 3) * 1920.0 - x * 945.0) / 2048.0 / 45.0
        t(5) = ((x ^ 11) * 27.0 + (x ^ 9) * 339.0 + (x ^ 7) * 930.0 - (x ^ 5) * 1782.0 - (x ^ 3) * 765.0 + x * 17955.0) / 8192.0 / 45.0
        sum1 = t(0)
        For i = 1 To 5
            sum1 = sum1 + t(i) / (dff ^ i)
        Next i
        vt_dist = sum1
        Exit Function
L1:
        g_message = "統計値の計算に問題があります。(vt_dist)"
        vt_dist = G_DATAERROR
    End Function

    'コルモゴロフ・スミルノフ分布の確率の計算
    Public Function pks_dist(ByRef n As Integer, ByRef d As Double) As Double
        On Error GoTo L0
        Dim param(6) As Double
        Dim pv As Double
        Dim tb1(14, 6) As Double
        Dim i As Integer
        Dim data1(6) As Double
        ' param holds the probability levels; tb1 row 0 repeats them and rows 1 to 14 hold the
        ' table values for each level.
        param(0) = 0.01
        param(1) = 0.05
        param(2) = 0.25
        param(3) = 0.5
        param(4) = 0.75
        param(5) = 0.95
        param(6) = 0.99
        tb1(0, 0) = 0.01
        tb1(0, 1) = 0.05
        tb1(0, 2) = 0.25
        tb1(0, 3) = 0.5
        tb1(0, 4) = 0.75
        tb1(0, 5) = 0.95
        tb1(0, 6) = 0.99
        tb1(1, 0) = 0.014
        tb1(1, 1) = 0.0674
        tb1(1, 2) = 0.2929
        tb1(1, 3) = 0.5176
        tb1(1, 4) = 0.7071
        tb1(1, 5) = 1.098
        tb1(1, 6) = 1.2728
        tb1(2, 0) = 0.01699
        tb1(2, 1) = 0.07919
        tb1(2, 2) = 0.3112
        tb1(2, 3) = 0.5147
        tb1(2, 4) = 0.7539
        tb1(2, 5) = 1.1017
        tb1(2, 6) = 1.3589
        tb1(3, 0) = 0.01943
        tb1(3, 1) = 0.08789
        tb1(3, 2) = 0.3202
        tb1(3, 3) = 0.511
        tb1(3, 4) = 0.7642
        tb1(3, 5) = 1.1304
        tb1(3, 6) = 1.3777
        tb1(4, 0) = 0.02152
        tb1(4, 1) = 0.09471
        tb1(4, 2) = 0.3249
        tb1(4, 3) = 0.5245
        tb1(4, 4) = 0.7674
        tb1(4, 5) = 1.1392
        tb1(4, 6) = 1.4024
        tb1(5, 0) = 0.02336
        tb1(5, 1) = 0.1002
        tb1(5, 2) = 0.3272
        tb1(5, 3) = 0.5319
        tb1(5, 4) = 0.7703
        tb1(5, 5) = 1.1463
        tb1(5, 6) = 1.4144
        tb1(6, 0) = 0.02501
        tb1(6, 1) = 0.1048
        tb1(6, 2) = 0.328
        tb1(6, 3) = 0.5364
        tb1(6, 4) = 0.7755
        tb1(6, 5) = 1.1537
        tb1(6, 6) = 1.4246
        tb1(7, 0) = 0.0265
        tb1(7, 1) = 0.1086
        tb1(7, 2) = 0.328
        tb1(7, 3) = 0.5392
        tb1(7, 4) = 0.7797
        tb1(7, 5) = 1.1586
        tb1(7, 6) = 1.4327
        tb1(8, 0) = 0.02786
        tb1(8, 1) = 0.1119
        tb1(8, 2) = 0.3274
        tb1(8, 3) = 0.5411
        tb1(8, 4) = 0.7825
        tb1(8, 5) = 1.1624
        tb1(8, 6) = 1.4388
        tb1(9, 0) = 0.02912
        tb1(9, 1) = 0.1147
        tb1(9, 2) = 0.3297
        tb1(9, 3) = 0.5426
        tb1(9, 4) = 0.7845
        tb1(9, 5) = 1.1658
        tb1(9, 6) = 1.444
        tb1(10, 0) = 0.03028
        tb1(10, 1) = 0.1172
        tb1(10, 2) = 0.333
        tb1(10, 3) = 0.5439
        tb1(10, 4) = 0.7863
        tb1(10, 5) = 1.1688
        tb1(10, 6) = 1.4484
        tb1(11, 0) = 0.03137
        tb1(11, 1) = 0.1193
        tb1(11, 2) = 0.3357
        tb1(11, 3) = 0.5453
        tb1(11, 4) = 0.788
        tb1(11, 5) = 1.1714
        tb1(11, 6) = 1.4521
        tb1(12, 0) = 0.03424
        tb1(12, 1) = 0.1244
        tb1(12, 2) = 0.3412
        tb1(12, 3) = 0.55
        tb1(12, 4) = 0.7926
        tb1(12, 5) = 1.1773
        tb1(12, 6) = 1.4606
        tb1(13, 0) = 0.03807
        tb1(13, 1) = 0.1298
        tb1(13, 2) = 0.3461
        tb1(13, 3) = 0.5547
        tb1(13, 4) = 0.7975
        tb1(13, 5) = 1.1839
        tb1(13, 6) = 1.4698
        tb1(14, 0) = 0.04354
        tb1(14, 1) = 0.1351
        tb1(14, 2) = 0.3509
        tb1(14, 3) = 0.5605
        tb1(14, 4) = 0.8036
        tb1(14, 5) = 1.1916
        tb1(14, 6) = 1.4801
        ' n ≤ 12 reads row n-1 directly; d in (row(i), row(i+1)] gives param(i), d above the last
        ' column gives 0.99, and d at or below the first column leaves pv at 0. The result is 1 -
        ' pv. Example: n = 5, d = 0.5 falls between 0.3249 and 0.5245, so pv = 0.25 and 0.75 is
        ' returned.
        If n <= 0 Then GoTo L0
        If n <= 12 Then
            If d < tb1(n - 1, 0) Then pv = 0.0
            If d > tb1(n - 1, 6) Then pv = 0.99
            For i = 0 To 5
                If d > tb1(n - 1, i) And d <= tb1(n - 1, i + 1) Then
                    pv = param(i)
                End If
            Next
        ElseIf n > 12 And n <= 15 Then
            ' Linear interpolation between rows 11 and 12 by (n-12)/3; n = 15 lands exactly on row
            ' 12 and n = 13 one third of the way.
            For i = 0 To 6
                data1(i) = tb1(11, i) + ((n - 12) / 3.0) * (tb1(12, i) - tb1(11, i))
            Next i
            If d < data1(0) Then pv = 0.0
            If d > data1(6) Then pv = 0.99
            For i = 0 To 5
                If d > data1(i) And d <= data1(i + 1) Then
                    pv = param(i)
                End If
            Next i
        ElseIf n > 15 And n <= 20 Then
            ' The same interpolation between rows 12 and 13 by (n-15)/5.
            For i = 0 To 6
                data1(i) = tb1(12, i) + ((n - 15) / 5.0) * (tb1(13, i) - tb1(12, i))
            Next i
            If d < data1(0) Then pv = 0.0
            If d > data1(6) Then pv = 0.99
            For i = 0 To 5
                If d > data1(i) And d <= data1(i + 1) Then
                    pv = param(i)
                End If
            Next i
        ElseIf n > 20 And n <= 30 Then
            ' The same interpolation between rows 13 and 14 by (n-20)/10.
            For i = 0 To 6
                data1(i) = tb1(13, i) + ((n - 20) / 10.0) * (tb1(14, i) - tb1(13, i))
            Next i
            If d < data1(0) Then pv = 0.0
            If d > data1(6) Then pv = 0.99
            For i = 0 To 5
                If d > data1(i) And d <= data1(i + 1) Then
                    pv = param(i)
                End If
            Next i
        ElseIf n > 30 Then
            ' Beyond 30 observations a closed-form expression in d and √n takes the place of the
            ' table.
            pv = 1 - Math.Exp(-2 * ((d + 1 / 6 / (n ^ 0.5)) ^ 2))
        End If
        pks_dist = 1.0 - pv
        Exit Function
L0:
        g_message = "確率の計算に問題があります。(pks_dist)"
        pks_dist = G_DATAERROR
    End Function

    '正規統計量による正規性の検定
    '標本が正規分布に従っている場合、Msw_dataの値は0に近づく
    ' 参考:石村著 統計ソフトによる分析(第2版) p.169
    Public Function psw_data(ByVal n As Integer, ByRef data() As Double) As Double
        On Error GoTo L1
        ' A generic message is set at the start; the L1 handler replaces it on failure.
        g_message = "処理できません。"
        Dim i As Integer
        Dim x0(n - 1) As Double
        Dim A(n - 1) As Double
        Dim B(n - 1) As Double
        Dim C0() As Double
        Dim ifl As Integer
        Dim sum1, sum2, mu1, mu2, g1, m1, m2 As Double
        ReDim C0(n - 1)
        If n <= 1 Then GoTo L1
        sum1 = 0.0
        sum2 = 0.0
        For i = 0 To n - 1
            sum1 = sum1 + data(i)
            sum2 = sum2 + (data(i)) ^ 2
        Next i
        ' mu1 is the mean and mu2 the sample standard deviation with divisor n - 1; the data are
        ' standardized with them before sorting.
        mu1 = sum1 / n
        mu2 = (((sum2 / n) - mu1 ^ 2) * n / (n - 1)) ^ 0.5
        For i = 0 To n - 1
            x0(i) = (data(i) - mu1) / mu2
        Next i
        ' quick_sort puts the standardized values in ascending order; a failure status sends
        ' control to L1.
        ifl = quick_sort(0, n - 1, x0)
        If ifl <> 0 Then GoTo L1
        Dim Bp, Un As Double
        ' Normal scores C0(i) = vnorm_dist(1 - (i+1)/(n+1)) rise from negative to positive,
        ' matching the ascending data. For n = 3 the levels are 0.75, 0.5 and 0.25, giving about
        ' -0.674, 0 and 0.674.
        For i = 0 To n - 1
            B(i) = (i + 1) / (n + 1)
            Un = 1 - B(i)
            C0(i) = vnorm_dist(Un)
        Next i
        sum2 = 0.0
        For i = 0 To n - 1
          sum2 = sum2 + C0(i) ^ 2
        Next i
        ' The scores are scaled to unit length so they act as weights A.
        For i = 0 To n - 1
          A(i) = C0(i) / ((sum2) ^ (0.5))
        Next i
        sum1 = 0.0
        sum2 = 0.0
        For i = 0 To n - 1
          sum1 = sum1 + A(i) * x0(i)
          sum2 = sum2 + x0(i) ^ 2
        Next i
        ' Bp = (Σ A·x)² / Σ x² measures how closely the sorted data follow the scores; it is at
        ' most 1 and close to 1 for normal-looking samples.
        Bp = sum1 ^ 2 / sum2
        ' log(1 - Bp) is shifted by g1 and divided by mu1, both of which depend on n through log n
        ' and log log n, and the resulting deviate's upper-tail probability is returned.
        m1 = Math.Log(n)
        m2 = Math.Log(m1)
        g1 = -1.2725 + 1.0521 * (m2 - m1)
        mu1 = 1.0308 - 0.26758 * (m2 + 2.0 / m1)
        mu2 = (Math.Log(1.0 - Bp) - g1) / mu1
        psw_data = pnorm_dist(mu2)
        Exit Function
L1:
        psw_data = G_DATAERROR
        g_message = "確率が求まりません。(psw_data)"
    End Function

    'バブルソート
    Public Function bubble_sort(ByRef no As Integer,
    ByRef a() As Double, ByRef b() As Integer, ByRef mode As Integer) As Integer
        On Error GoTo L0
        Dim i, j, sw As Integer
        Dim tmp As Double
        Dim ifl As Boolean
        ' b starts as the identity permutation and is swapped together with a, so afterwards b(k)
        ' is the original index of the k-th sorted value.
        For i = 0 To no - 1
            b(i) = i
        Next i
        ' sw is the last position still unsorted: each pass records where its final swap happened,
        ' and a pass without swaps sets sw to -1 and ends the loop. Example: a = {3,1,2} in mode 0
        ' becomes {1,2,3} with b = {1,2,0} after two passes.
        sw = no - 1
        Do While sw >= 0
            j = -1
            For i = 1 To sw
                ' mode 0 sorts ascending; any other mode sorts descending.
                If mode = 0 Then
                    ifl = a(i - 1) > a(i)
                Else
                    ifl = a(i - 1) < a(i)
                End If
                If ifl Then
                    j = i - 1
                    tmp = a(j)
                    a(j) = a(i)
                    a(i) = tmp
                    tmp = b(j)
                    b(j) = b(i)
                    b(i) = tmp
                End If
            Next i
            sw = j
        Loop
        bubble_sort = 0
        Exit Function
L0:
        g_message = "ソート処理に問題があります。(bubble_sort)"
        bubble_sort = 1
    End Function

    '文字列バブルソート
    Public Function str_bubble_sort(ByVal no As Integer, _
    ByRef a() As Object, ByRef b() As Integer, ByVal mode As Integer) As Integer
        On Error GoTo L0
        Dim i, j, sw As Integer
        Dim tmp As Object
        Dim ifl As Boolean
        For i = 0 To no - 1
            b(i) = i
        Next i
        sw = no - 1
        Do While sw >= 0
            j = -1
            For i = 1 To sw
                ' Same scheme as bubble_sort, but the elements are Objects compared with the
                ' late-bound > and < operators; get_param1 and get_param2 pass their name lists
                ' here.
                If mode = 0 Then
                    ifl = a(i - 1) > a(i)
                Else
                    ifl = a(i - 1) < a(i)
                End If
                If ifl Then
                    j = i - 1
                    tmp = a(j)
                    a(j) = a(i)
                    a(i) = tmp
                    Dim tmi As Integer = b(j)
                    b(j) = b(i)
                    b(i) = tmi
                End If
            Next i
            sw = j
        Loop
        str_bubble_sort = 0
        Exit Function
L0:
        g_message = "ソート処理に問題があります。(str_bubble_sort)"
        str_bubble_sort = 1
    End Function

    'quicksort
    Public Function quick_sort(ByRef first As Integer, ByRef last As Integer, ByRef a() As Double) As Integer
        On Error GoTo L1
        Dim left_index, right_index, ifl As Integer
        Dim x, y As Double
        left_index = first
        right_index = last
        ' The middle element is the pivot. (first + last) / 2 is a Double that is rounded to even
        ' when used as an index, so 0 and 3 select index 2, and 0 and 5 also select index 2.
        x = a((first + last) / 2)
        Do
            While a(left_index) < x
                left_index = left_index + 1
            End While
            While x < a(right_index)
                right_index = right_index - 1
            End While
            ' Once the indices meet, everything left of left_index is ≤ x and everything right of
            ' right_index is ≥ x.
            If left_index >= right_index Then Exit Do
            y = a(left_index)
            a(left_index) = a(right_index)
            a(right_index) = y
            left_index = left_index + 1
            right_index = right_index - 1
        Loop
        ' Each side is sorted recursively only when it has at least two elements; a status of 1
        ' from any level is passed up.
        If first < left_index - 1 Then
            ifl = quick_sort(first, left_index - 1, a)
            If (ifl = 1) Then GoTo L1
        End If
        If right_index + 1 < last Then
            ifl = quick_sort(right_index + 1, last, a)
            If (ifl = 1) Then GoTo L1
        End If
        quick_sort = 0
        Exit Function
L1:
        g_message = "ソート処理に問題があります。(quick_sort)"
        quick_sort = 1
    End Function

    '分数形式の文字列小数に変換
    Public Function frac_to_dec(ByRef st As String) As Double
        On Error GoTo L0
        Dim i As Integer
        ' st is ByRef, so the caller's string is replaced by the DelSpace result.
        st = _
          DelSpace(st)
        ' Text without "/" is read by Val; otherwise numerator and denominator are read
        ' separately, e.g. "3/4" gives 0.75.
        i = InStr(1, st, "/")
        If i = 0 Then
            frac_to_dec = Val(st)
        Else
            frac_to_dec = Val(Left(st, i - 1)) / Val(Right(st, Len(st) - i))
        End If
        Exit Function
L0:
        g_message = "数値に変換できません。"
        frac_to_dec = G_DATAERROR
    End Function

    '小数(x)を小数点以下mode桁の分数(文字列)に変換する
    Public Function dec_to_frac(
    ByRef x As Double,
    ByRef n As Integer,
    ByRef mode As Integer) As String
        On Error GoTo L1
        If n > G_MAXROW Then
            dec_to_frac = Format(x, "0.000000")
            Exit Function
        End If
        If Not IsNumeric(x) Then GoTo L1
        Dim m As Integer
        Dim r, d As Double
        Dim i, j, k, ifl As Integer
        Dim st As String
        st = ""
        ' Works on |x| and adds the sign back into the text later; a value beyond the Integer
        ' range raises an error and ends at L1 with six-decimal text.
        r = System.Math.Abs(x)
        m = Int(r + g_err0)
        ' Within 2·g_err0 of a whole number the integer alone is returned, e.g. -3 gives "-3".
        If System.Math.Abs(r - m) < 2.0 * g_err0 Then
            If x >= -g_err0 Then
                dec_to_frac = Format(m)
            Else
                dec_to_frac = Format(-m)
            End If
            Exit Function
        End If
        d = r - m
        i = 0
        ' Searches denominators 1 to n for the first j where d·j is within g_err0·j of an integer
        ' k. Example with a small g_err0: x = 2.75 gives d = 0.75 and the first hit is j = 4, k =
        ' 3, producing "11/4" in mode 0 and "2･3/4" otherwise.
        For j = 1 To n
            k = Int(((d + g_err0) * j))
            If System.Math.Abs(d * j - k) < g_err0 * j Then
                If mode = 0 Then
                    ifl = m * j + k
                    If x >= -g_err0 Then
                        st = Format(ifl) & _
                        "/" & Format(j)
                    Else
                        st = Format(-ifl) & _
                        "/" & Format(j)
                    End If
                Else
                    If x >= -g_err0 Then
                        If m = 0 Then
                            st = Format(k) & _
                            "/" & Format(j)
                        Else
                            st = Format(m) & _
                            "･" & Format(k) & _
                            "/" & Format(j)
                        End If
                    Else
                        If m = 0 Then
                            st = Format(-k) & _
                            "/" & Format(j)
                        Else
                            st = Format(-m) & _
                            "･" & Format(k) & _
                            "/" & Format(j)
                        End If
                    End If
                End If
                i = 1
                Exit For
            End If
        Next j
        ' With no denominator close enough, six-decimal text is returned; π with n = 100 gives
        ' "3.141593".
        If i = 1 Then
            dec_to_frac = st
        Else
            dec_to_frac = Format(x, "0.000000")
        End If
        Exit Function
L1:
        dec_to_frac = Format(x, "0.000000")
    End Function

    'mode=1 repdecimal :小数点第1位,2位,3位,4位,5位,6位　の式を求める
    Public Function repdecimal(ByRef var As Object) As String
        On Error GoTo L0
        Dim var1 As Object
        ' var1 is nudged away from zero by g_err0 before Fix, so a value stored just below a digit
        ' boundary still truncates to the intended digit.
        If var >= 0 Then
            var1 = var + g_err0
        Else
            var1 = var - g_err0
        End If
        If IsNumeric(var) Then
            ' Returns the shortest format from none up to six decimals that reproduces var within
            ' the scaled tolerance. Example: 1.25 fails at one decimal (12.5 vs 12) but matches at
            ' two, giving "0.00"; 1/3 reaches "0.000000". Non-numeric input ends as "", through
            ' either IsNumeric or the handler.
            If System.Math.Abs(var - Fix(var1)) < g_err0 Then
                repdecimal = "0"
            ElseIf System.Math.Abs(10.0 * var - Fix(10.0 * var1)) < 10.0 * g_err0 Then
                repdecimal = "0.0"
            ElseIf System.Math.Abs(100.0 * var - Fix(100.0 * var1)) < 100.0 * g_err0 Then
                repdecimal = "0.00"
            ElseIf System.Math.Abs(1000 * var - Fix(1000.0 * var1)) < 1000.0 * g_err0 Then
                repdecimal = "0.000"
            ElseIf System.Math.Abs(10000.0 * var - Fix(10000.0 * var1)) < 10000.0 * g_err0 Then
                repdecimal = "0.0000"
            ElseIf System.Math.Abs(100000.0 * var - Fix(100000.0 * var1)) < 100000.0 * g_err0 Then
                repdecimal = "0.00000"
            Else
                repdecimal = "0.000000"
            End If
        Else
            repdecimal = ""
        End If
        Exit Function
L0:
        repdecimal = ""
    End Function

    '階乗 n!
    Public Function fact(ByVal n As Integer) As Double
        On Error GoTo L0
        Dim i As Integer
        Dim su As Double
        ' n ≤ 0 leaves the product at 1. Past 170 the Double product overflows to infinity rather
        ' than raising an error.
        su = 1.0
        For i = 1 To n
            su = su * i
        Next i
        fact = su
        Exit Function
L0:
        fact = -1
    End Function

    '組み合わせ nCr
    Public Function comb(ByVal n As Integer, ByVal r As Integer) As Double
        On Error GoTo L0
        If n < r Then
            comb = -1
            Exit Function
        End If
        Dim x, y, z As Double
        Dim i As Integer
        ' x becomes n! and y becomes r!·(n-r)!, since the third loop also multiplies into y while
        ' z stays 1. Example: n = 5, r = 2 gives 120 / (2·6) = 10.
        x = 1.0
        For i = 1 To n
            x = x * i
        Next i
        y = 1.0
        For i = 1 To r
            y = y * i
        Next i
        Dim m As Integer
        m = n - r
        z = 1.0
        For i = 1 To m
            y = y * i
        Next i
        comb = (x / y) / z
        Exit Function
L0:
        comb = -1
    End Function

    '計算用スタックインターフェース関数
    Public Function push(ByRef data As Double) As Integer
        ' Returns 1 without storing anything when the stack is full, otherwise 0.
        If sp = G_MAXPAGE Then
            push = 1
        Else
            stack(sp) = data
            sp = sp + 1
            push = 0
        End If
    End Function

    '計算用スタックインターフェース関数
    Public Function pop(ByRef data As Double) As Integer
        ' Returns 1 and leaves data unchanged when the stack is empty.
        If sp = 0 Then
            pop = 1
        Else
            sp = sp - 1
            data = stack(sp)
            pop = 0
        End If
    End Function

    '数式中の数値,数式の抽出関数
    Public Function readstr(ByRef a As String) As String
        Dim temp As Integer
        Dim i, L, op_no, len1 As Integer

        ' The token table is rebuilt on each call; function names carry their opening parenthesis,
        ' so "SIN(" is recognised as one token.
        op_number = 15
        ReDim op(op_number)
        op(0) = "^"
        op(1) = "*"
        op(2) = "/"
        op(3) = "+"
        op(4) = "-"
        op(5) = "("
        op(6) = ")"
        op(7) = "SIN("
        op(8) = "COS("
        op(9) = "TAN("
        op(10) = "ATAN("
        op(11) = "EXP("
        op(12) = "LOG("
        op(13) = "INT("
        op(14) = "ABS("
        op(15) = "LOG10("

        len1 = Len(a)
        op_no = 0
        L = len1 + 1
        ' Finds the earliest position in a where any table token starts, remembering that token's
        ' length.
        For i = 0 To op_number
            temp = InStr(1, a, op(i))
            If temp > 0 And temp < L Then
                L = temp
                op_no = Len(op(i))
            End If
        Next i
        ' Returns and removes from a the next token: all of a when no operator remains, the
        ' operator itself when a starts with one, or else the operand text before the operator.
        ' Example: "2*SIN(X)" yields "2", "*", "SIN(", "X", ")" and then "".
        If L = len1 + 1 Then
            readstr = a
            a = ""
        ElseIf L = 1 Then
            readstr = Left(a, op_no)
            a = Right(a, Len(a) - op_no)
        Else
            readstr = Left(a, L - 1)
            a = Right(a, len1 - L + 1)
        End If
    End Function

    ''' <summary>
    ''' Parses one operand and returns the token after it as lookahead, appending postfix to b.
    ''' Operator tokens and "" are returned untouched with nothing appended, which is why add0
    ''' supplies a leading 0 before a unary minus.
    ''' </summary>
    Public Function factor(ByRef a As String, ByRef b As String) As String
        Dim c, d As String
        c = readstr(a)
        If c = "(" Then
            c = expression(a, b)
            ' A matching ")" is consumed; otherwise "? " is appended to b to mark the unbalanced
            ' group.
            If c = ")" Then
                c = readstr(a)
            Else
                b = b + "? "
            End If
        ElseIf c = "SIN(" Or c = "COS(" Or c = "TAN(" Or c = "ATAN(" Then
            d = c
            c = expression(a, b)
            If c = ")" Then
                ' The function name without "(" is appended after its argument, so "SIN(X)"
                ' becomes "X SIN ".
                b = b + Left(d, InStr(1, d, "(") - 1) + " "
                c = readstr(a)
            Else
                b = b + "? "
            End If
        ElseIf c = "EXP(" Or c = "LOG(" Or _
          c = "INT(" Or c = "ABS(" Or c = "LOG10(" Then
            d = c
            c = expression(a, b)
            If c = ")" Then
                b = b + Left(d, InStr(1, d, "(") - 1) + " "
                c = readstr(a)
            Else
                b = b + "? "
            End If
        ElseIf c = ")" Or c = "^" Or c = "*" Or c = "/" Then
        ElseIf c = "+" Or c = "-" Or c = "" Then
        Else
            b = b + c + " "
            c = readstr(a)
        End If
        factor = c
    End Function

    Public Function power(ByRef a As String, ByRef b As String) As String
        Dim c As String
        c = factor(a, b)
        Do While True
            If c = "^" Then
                ' The "^ " goes after the right operand, which makes repeated powers
                ' left-associative: "2^3^2" becomes "2 3 ^ 2 ^ ", evaluated as 64.
                c = factor(a, b)
                b = b + "^ "
            Else
                Exit Do
            End If
        Loop
        power = c
    End Function

    Public Function term(ByRef a As String, ByRef b As String) As String
        Dim c As String
        ' Multiplication and division are parsed at this level, above + and -, each appended after
        ' its right operand.
        c = power(a, b)
        Do While True
            If c = "*" Then
                c = power(a, b)
                b = b + "* "
            ElseIf c = "/" Then
                c = power(a, b)
                b = b + "/ "
            Else
                Exit Do
            End If
        Loop
        term = c
    End Function

    ''' <summary>
    ''' Example: "1+2*3" gives b = "1 2 3 * + ", every token followed by one space.
    ''' </summary>
    Public Function expression(ByRef a As String, ByRef b As String) As String
        Dim c As String
        c = term(a, b)
        Do While True
            If c = "+" Then
                c = term(a, b)
                b = b + "+ "
            ElseIf c = "-" Then
                c = term(a, b)
                b = b + "- "
            Else
                Exit Do
            End If
        Loop
        expression = c
    End Function

    ''' <summary>
    ''' Entry point of the parser: only the postfix text in b is returned, and the final lookahead
    ''' token is dropped.
    ''' </summary>
    Public Function invPorland(ByRef a As String) As String
        Dim b, c As String
        b = ""
        c = expression(a, b)
        invPorland = b
    End Function

    '※文字列(st)に含まれる文字列(sv)をxの値に置き換える
    Public Function set_valstring(st As String, sv As String, x As Double) As String
        Dim st1, stv, st3 As String
        Dim i As Integer
        st3 = ""
        ' A space is appended so the last token also ends in one; each whole token equal to sv is
        ' replaced by Format(x), e.g. "X 2 *" with sv = "X" and x = 3 gives "3 2 *". The trailing
        ' space is removed at the end.
        st1 = st & " "
        i = InStr(1, st1, " ")
        Do While i > 0
            stv = SLeft(st1, i - 1)  '文字列を取り出す
            If stv = sv Then
                st3 = st3 & Format(x) & " "
            Else
                st3 = st3 & stv & " "
            End If
            st1 = SRight(st1, Len(st1) - i)
            i = InStr(1, st1, " ")
        Loop
        st3 = SLeft(st3, Len(st3) - 1)

        Return st3
    End Function

    Public Function valexp2(i As Object, ByRef a As String) As Double
        Dim data1, data2 As Double
        Dim b, c As String
        Dim j, k As Integer
        Dim flg As Boolean
        On Error GoTo L0
        b = a
        ' The stack is reset so values left over from an earlier evaluation do not leak in.
        sp = 0
        ' Only tokens followed by a space are read, which matches the trailing space invPorland
        ' puts after every token.
        j = InStr(1, b, " ")
        Do While j > 0
            c = Left(b, j - 1)
            b = Right(b, Len(b) - j)
            If c = "^" Then
                ' Binary operators pop the right operand first, so "5 2 - " gives 3 and "1 2 3 * +
                ' " gives 7.
                k = pop(data2)
                If k = 0 Then k = pop(data1)
                If k = 0 Then
                    k = push(data1 ^ data2)
                End If
            ElseIf c = "+" Then
                k = pop(data2)
                If k = 0 Then k = pop(data1)
                If k = 0 Then
                    k = push(data1 + data2)
                End If
            ElseIf c = "-" Then
                c = Left(b, j - 1)  'マイナスは中置形？
                If flg Then
                    k = pop(data2)
                    If k = 0 Then k = push(-1.0 * data2)
                Else
                    k = pop(data2)
                    If k = 0 Then k = pop(data1)
                    If k = 0 Then k = push(data1 - data2)
                End If
            ElseIf c = "*" Then
                k = pop(data2)
                If k = 0 Then k = pop(data1)
                If k = 0 Then
                    k = push(data1 * data2)
                End If
            ElseIf c = "/" Then
                k = pop(data2)
                If k = 0 Then k = pop(data1)
                If k = 0 Then
                    k = push(data1 / data2)
                End If
            ElseIf c = "SIN" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Sin(data2))
                End If
            ElseIf c = "COS" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Cos(data2))
                End If
            ElseIf c = "TAN" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Tan(data2))
                End If
            ElseIf c = "ATAN" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Atan(data2))
                End If
            ElseIf c = "EXP" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Exp(data2))
                End If
            ElseIf c = "LOG" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Log(data2))
                End If
            ElseIf c = "INT" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Int(data2))
                End If
            ElseIf c = "ABS" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Abs(data2))
                End If
            ElseIf c = "LOG10" Then
                k = pop(data2)
                If k = 0 Then
                    k = push(Math.Log(data2) / Math.Log(10.0))
                End If
            ElseIf c = "IVAL" Then
                ' IVAL pushes the caller's i; PI, EP and RND push constants or a random number,
                ' and DIFF reads gs_data(i-1, 1) only when i is positive.
                data2 = i
                k = push(data2)
            ElseIf c = "PI" Then
                data2 = G_PINUMBER
                k = push(data2)
            ElseIf c = "EP" Then
                data2 = G_ENUMBER
                k = push(data2)
            ElseIf c = "RND" Then
                data2 = Rnd()
                k = push(data2)
            ElseIf i > 0 And c = "DIFF" Then
                data2 = Val(gs_data(i - 1, 1))
                k = push(data2)
            Else
                ' Any other token goes through Val, so numbers are pushed as read and unknown
                ' names become 0.
                data2 = Val(c)
                k = push(data2)
            End If
            j = InStr(1, b, " ")
        Loop
        ' The value left on top of the stack is the result.
        k = pop(data2)
        valexp2 = data2
        Exit Function
L0:
        valexp2 = G_DATAERROR
    End Function

    '二項演算の+is-を+,-,*,/,^,(,)の前に"0"を挿入する
    Public Function add0(ByRef st As String) As String
        Dim st1 As String
        Dim i As Integer
        On Error GoTo L0
        st1 = st

        ' A minus at the very start becomes "0-", so "-2^2" turns into "0-2^2" and evaluates to
        ' -4.
        i = InStr(1, st1, "-")     '先頭がマイナスのとき
        If i = 1 Then
            st1 = "0" + st1
        End If

        ' Every "(-" becomes "(0-"; the search resumes just after the parenthesis, and the
        ' inserted "0" is passed over harmlessly.
        i = InStr(1, st1, "(")
        Do While i > 0
            If Mid(st1, i + 1, 1) = "-" Then
                st1 = Left(st1, i) + "0" + Right(st1, Len(st1) - i)
            End If
            i = InStr(i + 1, st1, "(")
        Loop

        add0 = st1
        Exit Function

L0:
        add0 = ""
    End Function

    'm_expは逆ポーランドで出力される
    Public Function set_exp(st As String) As String
        On Error GoTo L0
        Dim m_exp As String

        m_exp = st
        m_exp = DelSpace(m_exp)
        ' Upper-casing comes before parsing because readstr matches the upper-case names in its
        ' table, such as "SIN(".
        m_exp = UCase(m_exp)
        m_exp = add0(m_exp)             '-プラスを挿入する(-2**2=4**2なので)
        m_exp = invPorland(m_exp)
        set_exp = m_exp
        Exit Function
L0:
        set_exp = ""
        g_message = "数式評価に問題があります。(set_exp)"
    End Function

    Function rep_piexp(ByRef dat As Double) As String
        On Error GoTo L0
        Dim num As Double
        Dim val2, val1, st As String
        Dim i As Integer
        ' Expresses dat as a multiple of π, using denominators up to G_MAXPAGE in improper form.
        ' Examples: π/2 gives "π/2", 3π/4 gives "3π/4", 2π gives "2π", -π gives "-π" and 0 gives
        ' "0".
        num = dat / G_PINUMBER
        val1 = dec_to_frac(num, G_MAXPAGE, 0)
        i = InStr(val1, "/")
        If i = 0 Then
            If Val(val1) = 1.0 Then
                st = "π"
            ElseIf Val(val1) = -1.0 Then
                st = "-π"
            ElseIf Val(val1) = 0.0 Then
                st = "0"
            Else
                st = val1 + "π"
            End If
        Else
            ' The numerator decides the prefix; a numerator of ±1 is dropped so that only π and
            ' its sign stay, and the "/denominator" part is kept as is.
            val2 = Left(val1, i - 1)
            If Val(val2) = 1.0 Then
                st = "π" + Right(val1, Len(val1) - i + 1)
            ElseIf Val(val2) = -1.0 Then
                st = "-π" + Right(val1, Len(val1) - i + 1)
            Else
                st = Left(val1, i - 1) + "π" + Right(val1, Len(val1) - i + 1)
            End If
        End If
        rep_piexp = st
        Exit Function
L0:
        rep_piexp = ""
    End Function

    '最大公約数
    Function gcd(ByVal n1 As Double, ByVal n2 As Double) As Integer
        Dim m As Integer
        ' Counts down from the smaller operand, truncated, until both values divide evenly;
        ' gcd(12, 18) tries 12 through 6 and returns 6.
        If (n1 <= n2) Then
            m = Int(n1)
        Else
            m = Int(n2)
        End If
        Do While (((n1 Mod m) <> 0) Or ((n2 Mod m) <> 0))
            m = m - 1
        Loop
        gcd = m
    End Function

    '最小公倍数
    Function lcm(ByVal n1 As Double, ByVal n2 As Double) As Integer
        Dim m As Integer
        If (n1 <= n2) Then
            m = Int(n2)
        Else
            m = Int(n1)
        End If
        ' Counts up from the larger operand until both values divide it; lcm(4, 6) tries 6 through
        ' 12 and returns 12.
        Do While (((m Mod n1) <> 0) Or ((m Mod n2) <> 0))
            m = m + 1
        Loop
        lcm = m
    End Function

    '２つの変数間の相関係数を求める
    Function correlvalue(ByVal n As Integer, _
    ByRef data(,) As Double) As Double
        On Error GoTo L0
        Dim i, j As Integer
        Dim vcov, mu(), sig2(), p1 As Double
        ' mu and sig2 are freshly allocated and so start at zero; p1 gathers Σ x·y in the same
        ' pass.
        ReDim mu(1)
        ReDim sig2(1)
        For i = 0 To n - 1
            For j = 0 To 1
                mu(j) = mu(j) + data(i, j)
                sig2(j) = sig2(j) + (data(i, j) ^ 2)
            Next j
            p1 = p1 + data(i, 0) * data(i, 1)
        Next i
        For j = 0 To 1
            mu(j) = mu(j) / n
            sig2(j) = sig2(j) / n - mu(j) ^ 2
        Next j
        ' Population covariance over the product of population standard deviations. Example:
        ' (1,2), (2,4), (3,6) gives vcov = 28/3 - 8 = 4/3 and √(2/3 · 8/3) = 4/3, so the result is
        ' 1.
        vcov = (p1 / n) - (mu(0) * mu(1))
        correlvalue = vcov / (sig2(0) * sig2(1)) ^ (0.5)
        Exit Function
L0:
        correlvalue = G_DATAERROR
    End Function

    '定義語のセット
    Public Sub set_defword()
        ' These 18 names are the operators and built-in words valexp2 understands, except DIFF;
        ' chk_defword and get_param1/get_param2 read this table.
        ndword = 18
        ReDim defword(ndword - 1)
        defword(0) = "^"
        defword(1) = "+"
        defword(2) = "-"
        defword(3) = "*"
        defword(4) = "/"
        defword(5) = "SIN"
        defword(6) = "COS"
        defword(7) = "TAN"
        defword(8) = "ATAN"
        defword(9) = "EXP"
        defword(10) = "LOG"
        defword(11) = "INT"
        defword(12) = "ABS"
        defword(13) = "LOG10"
        defword(14) = "IVAL"
        defword(15) = "PI"
        defword(16) = "EP"
        defword(17) = "RND"
    End Sub

    '定義語チェック
    '(戻り値)
    '0  :予約語以外
    '1  :予約語
    Public Function chk_defword(ByVal s As String) As Integer
        Dim i As Integer
        ' Until set_defword has run, ndword is 0 and every word reports 0.
        For i = 0 To ndword - 1
            If s = defword(i) Then
                chk_defword = 1
                Exit Function
            End If
        Next i
        chk_defword = 0
    End Function

    '変数のチェック（式に現れる変数VARiに対しては予約語とみなす）
    '(戻り値)
    '0  :予約語以外
    '1  :予約語
    Public Function chk_varword2(ByVal s As String) As Integer
        Dim i As Integer
        ' A word counts as a known variable when it equals an upper-cased entry among the first
        ' gs_varnumber names of gs_varname, or one of VAR1 to VAR<gs_varnumber>.
        For i = 1 To gs_varnumber
            If (s = UCase(gs_varname(i - 1))) Or _
            s = "VAR" & Format(i) Then
                chk_varword2 = 1
                Exit Function
            End If
        Next i
        chk_varword2 = 0
    End Function

    '計算式に現れる変数を抽出する
    '1度だけ現れる文字列を抽出する
    Public Sub get_param1(seq As String,
    ByRef npar As Integer, ByRef spar() As String)
        Dim j, ret, i, k, pos As Integer
        Dim st As String
        Dim s() As String
        ' At most 101 distinct names fit in s (indices 0 to 100).
        ReDim s(100)
        Dim st2 As String
        Dim a() As Integer = Nothing

        '計算式の文字列から定義語,数字以外を取り出す(変数名の抽出)
        st2 = seq
        k = 0
        ' Only tokens followed by a space are examined, matching the postfix strings that
        ' invPorland produces.
        pos = InStr(1, st2, " ")
        Do While pos > 0
            st = SLeft(st2, pos - 1)
            ' A token is kept when it is not numeric, not a reserved word and not a known
            ' variable, and only the first time it appears.
            If Not IsNumeric(st) And 
            chk_defword(st) = 0 And 
            chk_varword2(st) = 0 Then
                If k = 0 Then
                    s(k) = st
                    k = k + 1
                Else
                    j = 0
                    For i = 0 To k - 1
                        If st = s(i) Then j = 1 : Exit For
                    Next i
                    If j = 0 Then
                        s(k) = st
                        k = k + 1
                    End If
                End If
            End If
            st2 = SRight(st2, Len(st2) - pos)
            pos = InStr(1, st2, " ")
        Loop

        ReDim a(k - 1)
        ' Names are sorted ascending; a holds the permutation and is not used further. npar and
        ' spar are written only when the sort does not report 1, and spar must already be large
        ' enough. With no names, k = 0 and npar becomes 0.
        ret = str_bubble_sort(k, s, a, 0)  'ソート(昇順)
        If ret <> 1 Then
            npar = k
            For i = 0 To k - 1
                spar(i) = s(i)
            Next
        End If
    End Sub

    '計算式に現れる変数を抽出する
    '1度だけ現れる文字列を抽出する
    Public Sub get_param2(ByVal neq As Integer, _
    ByVal seq() As String, ByRef npar As Integer, ByRef spar() As String)
        Dim j, ret, i, k, pos As Integer
        Dim st As String
        Dim s() As String
        ReDim s(100)
        ' The equations are copied into ds so the scanning, which shortens each string, leaves the
        ' caller's array elements untouched.
        Dim ds() As String = New String(neq - 1) {}
        Dim a() As Integer = Nothing
        For i = 0 To neq - 1
            ds(i) = seq(i)
        Next

        '計算式の文字列から定義語,数字以外を取り出す(変数名の抽出)
        k = 0
        For i = 0 To neq - 1
            pos = InStr(1, ds(i), " ")
            Do While pos > 0
                st = SLeft(ds(i), pos - 1)
                ' Unlike get_param1, known variables are not filtered out; numbers and reserved
                ' words are skipped, and a name is kept once across all equations.
                If Not IsNumeric(st) And 
                chk_defword(st) = 0 Then
                    If k = 0 Then
                        s(k) = st
                        k = k + 1
                    Else
                        j = 0
                        For j0 As Integer = 0 To k - 1
                            If st = s(j0) Then j = 1 : Exit For
                        Next j0
                        If j = 0 Then
                            s(k) = st
                            k = k + 1
                        End If
                    End If
                End If
                ds(i) = SRight(ds(i), Len(ds(i)) - pos)
                pos = InStr(1, ds(i), " ")
            Loop
        Next i

        ReDim a(k - 1)
        ret = str_bubble_sort(k, s, a, 0)  'ソート(昇順)
        If ret <> 1 Then
            npar = k
            For i = 0 To k - 1
                spar(i) = s(i)
            Next
        End If
    End Sub

    '計算式の変数に値を設定する
    Public Function set_param(st As String, _
    ByVal npar As Integer, _
    ByVal spar() As String, _
    ByVal vpar() As Double) As String
        Dim j, pos As Integer
        Dim token As String
        ' A leading space is added so every token, including the first, is framed by spaces and
        ' can match " name ", which keeps "X" from matching inside "XY"; the added space is
        ' trimmed at the end.
        st = " " & st
        For j = 0 To npar - 1
            token = " " & spar(j) & " "
            pos = InStr(1, st, token)
            Do While pos > 0
                ' Example: "X Y + " with X = 1 and Y = 2 becomes " 1 Y + " and then " 1 2 + ",
                ' returned as "1 2 + ".
                st = SLeft(st, pos - 1) & " " & Format(vpar(j)) & " " & SRight(st, Len(st) - pos - Len(token) + 1)
                ' The search resumes at the space just after the inserted number, so two
                ' neighbouring occurrences that share a space are both replaced.
                pos = _
                InStr(pos + Len(Format(vpar(j))) + 1, st, token)
            Loop
        Next j
        st = SRight(st, Len(st) - 1)     '一番左のスペースをトリム
        set_param = st
    End Function

End Module

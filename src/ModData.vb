' Holds three global string tables, each paired with a count. Only the abbreviation table is
' filled here. set_adicstring sets its count and fills every slot with a lowercase abbreviation
' that ends in a period. Until set_adicstring runs, adicstring is Nothing, so it must be called
' before any code reads the table.
Partial Module ModData

    '--WdicSring,dict of Word
    Public g_maxwdicstring As Integer
    Public wdicstring() As String
    '--iDicString,basic phrases
    Public g_maxidicstring As Integer
    Public idicstring() As String
    '--adicstring,abbr dict: a.m. ,p.m. etc
    Public g_maxadicstring As Integer
    ''' <summary>
    ''' The first 47 entries are multi-letter abbreviations, and the last 26 are the single letters
    ''' a. through z.
    ''' </summary>
    Public adicstring() As String
    ''' <summary>
    ''' ReDim without Preserve throws away any earlier contents, so each call rebuilds the same 73
    ''' entries from scratch.
    ''' </summary>
    Public Sub set_adicstring()
        ' This is the number of entries, not the highest index: with 73, ReDim makes indices 0 to
        ' 72. Adding an entry means raising this number first, or its assignment goes out of
        ' range.
        g_maxadicstring = 73
        ReDim adicstring(0 To g_maxadicstring - 1)
        adicstring(0) = "a.m."
        adicstring(1) = "p.m."
        adicstring(2) = "i.e."
        adicstring(3) = "ex."
        adicstring(4) = "e.g."
        adicstring(5) = "eg."
        adicstring(6) = "u.s.a."
        adicstring(7) = "u.k."
        adicstring(8) = "prof."
        adicstring(9) = "mt."
        adicstring(10) = "mr."
        adicstring(11) = "mrs."
        adicstring(12) = "jr."
        adicstring(13) = "sun."
        adicstring(14) = "mon."
        adicstring(15) = "tue."
        adicstring(16) = "wed."
        adicstring(17) = "thu."
        adicstring(18) = "fri."
        adicstring(19) = "sat."
        adicstring(20) = "jan."
        adicstring(21) = "feb."
        adicstring(22) = "mar."
        adicstring(23) = "apr."
        adicstring(24) = "jun."
        adicstring(25) = "jul."
        adicstring(26) = "aug."
        adicstring(27) = "sep."
        adicstring(28) = "oct."
        adicstring(29) = "nov."
        adicstring(30) = "dec."
        adicstring(31) = "r.s.v.p."
        adicstring(32) = "dr."
        adicstring(33) = "co."
        adicstring(34) = "ltd."
        adicstring(35) = "etc."
        adicstring(36) = "u.n."
        adicstring(37) = "a.d."
        adicstring(38) = "b.c."
        adicstring(39) = "a.c."
        adicstring(40) = "d.c."
        adicstring(41) = "vs."
        adicstring(42) = "o.k."
        adicstring(43) = "ibid."
        adicstring(44) = "st."
        adicstring(45) = "sr."
        adicstring(46) = "str."
        ' Single letters run from a. at index 47 to z. at index 72, which is 26 entries and brings
        ' the total to 73.
        adicstring(47) = "a."
        adicstring(48) = "b."
        adicstring(49) = "c."
        adicstring(50) = "d."
        adicstring(51) = "e."
        adicstring(52) = "f."
        adicstring(53) = "g."
        adicstring(54) = "h."
        adicstring(55) = "i."
        adicstring(56) = "j."
        adicstring(57) = "k."
        adicstring(58) = "l."
        adicstring(59) = "m."
        adicstring(60) = "n."
        adicstring(61) = "o."
        adicstring(62) = "p."
        adicstring(63) = "q."
        adicstring(64) = "r."
        adicstring(65) = "s."
        adicstring(66) = "t."
        adicstring(67) = "u."
        adicstring(68) = "v."
        adicstring(69) = "w."
        adicstring(70) = "x."
        adicstring(71) = "y."
        adicstring(72) = "z."
    End Sub

End Module

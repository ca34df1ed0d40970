' Replaces two-character sequences with single characters. The function has the shape of a
' MatchEvaluator for Regex.Replace: it takes each match, swaps a recognised pair for its single
' character and leaves all other text as found. Pairs led by Chr(195) cover every second code from
' 128 to 191 and yield the second code plus 64. Pairs led by Chr(194) cover 161 to 191 and yield
' the second code itself, the same arithmetic as decoding a two-byte UTF-8 sequence. It is a
' Private member of the partial CiteManager class, so only that class can call it, and it keeps no
' state between calls.
Option Strict Off
Option Explicit On

Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Web
Imports System.Xml.Serialization


Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Takes one regex Match and returns its replacement text. The comparisons are plain string
    ''' equality, so a match longer or shorter than two characters, or any pair not listed, falls
    ''' through to the final Return and is put back unchanged. Tests run top to bottom and return at
    ''' the first hit; no pair appears twice, so their order does not change the result.
    ''' </summary>
    Private Function Utf8PairEvaluator(ByVal m As Match) As String
        ' Wrapped in Try so that a failure inside one evaluation is logged here rather than thrown
        ' back into the replacement that called it.
        Try
            ' Groups(0) is the entire matched text, not a capture group, so the pattern used with
            ' this evaluator decides how much text each test sees.
            Dim test As String = m.Groups(0).Value

            ' Chr maps codes above 127 through the current ANSI code page, so both the pairs
            ' tested here and the characters returned depend on that setting, and a change of code
            ' page changes which input matches. Each test in this first block pairs lead Chr(195)
            ' with a second code n and returns Chr(n + 64); for example, 195 & 128 gives 192.
            If test = Chr(195) & Chr(128) Then
                Return Chr(192)
            End If
            If test = Chr(195) & Chr(129) Then
                Return Chr(193)
            End If
            If test = Chr(195) & Chr(130) Then
                Return Chr(194)
            End If
            ' This pair returns Chr(195), the same code as the lead character, so the output of
            ' one replacement can itself start another pair if the text is passed through again.
            If test = Chr(195) & Chr(131) Then
                Return Chr(195)
            End If
            If test = Chr(195) & Chr(132) Then
                Return Chr(196)
            End If
            If test = Chr(195) & Chr(133) Then
                Return Chr(197)
            End If
            If test = Chr(195) & Chr(134) Then
                Return Chr(198)
            End If
            If test = Chr(195) & Chr(135) Then
                Return Chr(199)
            End If
            If test = Chr(195) & Chr(136) Then
                Return Chr(200)
            End If
            If test = Chr(195) & Chr(137) Then
                Return Chr(201)
            End If
            If test = Chr(195) & Chr(138) Then
                Return Chr(202)
            End If
            If test = Chr(195) & Chr(139) Then
                Return Chr(203)
            End If
            If test = Chr(195) & Chr(140) Then
                Return Chr(204)
            End If
            If test = Chr(195) & Chr(141) Then
                Return Chr(205)
            End If
            If test = Chr(195) & Chr(142) Then
                Return Chr(206)
            End If
            If test = Chr(195) & Chr(143) Then
                Return Chr(207)
            End If
            If test = Chr(195) & Chr(144) Then
                Return Chr(208)
            End If
            If test = Chr(195) & Chr(145) Then
                Return Chr(209)
            End If
            If test = Chr(195) & Chr(146) Then
                Return Chr(210)
            End If
            If test = Chr(195) & Chr(147) Then
                Return Chr(211)
            End If
            If test = Chr(195) & Chr(148) Then
                Return Chr(212)
            End If
            If test = Chr(195) & Chr(149) Then
                Return Chr(213)
            End If
            If test = Chr(195) & Chr(150) Then
                Return Chr(214)
            End If
            If test = Chr(195) & Chr(151) Then
                Return Chr(215)
            End If
            If test = Chr(195) & Chr(152) Then
                Return Chr(216)
            End If
            If test = Chr(195) & Chr(153) Then
                Return Chr(217)
            End If
            If test = Chr(195) & Chr(154) Then
                Return Chr(218)
            End If
            If test = Chr(195) & Chr(155) Then
                Return Chr(219)
            End If
            If test = Chr(195) & Chr(156) Then
                Return Chr(220)
            End If
            If test = Chr(195) & Chr(157) Then
                Return Chr(221)
            End If
            If test = Chr(195) & Chr(158) Then
                Return Chr(222)
            End If
            If test = Chr(195) & Chr(159) Then
                Return Chr(223)
            End If
            If test = Chr(195) & Chr(160) Then
                Return Chr(224)
            End If
            If test = Chr(195) & Chr(161) Then
                Return Chr(225)
            End If
            If test = Chr(195) & Chr(162) Then
                Return Chr(226)
            End If
            If test = Chr(195) & Chr(163) Then
                Return Chr(227)
            End If
            If test = Chr(195) & Chr(164) Then
                Return Chr(228)
            End If
            If test = Chr(195) & Chr(165) Then
                Return Chr(229)
            End If
            If test = Chr(195) & Chr(166) Then
                Return Chr(230)
            End If
            If test = Chr(195) & Chr(167) Then
                Return Chr(231)
            End If
            If test = Chr(195) & Chr(168) Then
                Return Chr(232)
            End If
            ' Worked example: 195 & 169 gives 169 + 64 = 233.
            If test = Chr(195) & Chr(169) Then
                Return Chr(233)
            End If
            If test = Chr(195) & Chr(170) Then
                Return Chr(234)
            End If
            If test = Chr(195) & Chr(171) Then
                Return Chr(235)
            End If
            If test = Chr(195) & Chr(172) Then
                Return Chr(236)
            End If
            If test = Chr(195) & Chr(173) Then
                Return Chr(237)
            End If
            If test = Chr(195) & Chr(174) Then
                Return Chr(238)
            End If
            If test = Chr(195) & Chr(175) Then
                Return Chr(239)
            End If
            If test = Chr(195) & Chr(176) Then
                Return Chr(240)
            End If
            If test = Chr(195) & Chr(177) Then
                Return Chr(241)
            End If
            If test = Chr(195) & Chr(178) Then
                Return Chr(242)
            End If
            If test = Chr(195) & Chr(179) Then
                Return Chr(243)
            End If
            If test = Chr(195) & Chr(180) Then
                Return Chr(244)
            End If
            If test = Chr(195) & Chr(181) Then
                Return Chr(245)
            End If
            If test = Chr(195) & Chr(182) Then
                Return Chr(246)
            End If
            If test = Chr(195) & Chr(183) Then
                Return Chr(247)
            End If
            If test = Chr(195) & Chr(184) Then
                Return Chr(248)
            End If
            If test = Chr(195) & Chr(185) Then
                Return Chr(249)
            End If
            If test = Chr(195) & Chr(186) Then
                Return Chr(250)
            End If
            If test = Chr(195) & Chr(187) Then
                Return Chr(251)
            End If
            If test = Chr(195) & Chr(188) Then
                Return Chr(252)
            End If
            If test = Chr(195) & Chr(189) Then
                Return Chr(253)
            End If
            If test = Chr(195) & Chr(190) Then
                Return Chr(254)
            End If
            ' Last entry for lead 195: second code 191 gives 255, so this block spans exactly 64
            ' second codes, 128 through 191, with no gaps.
            If test = Chr(195) & Chr(191) Then
                Return Chr(255)
            End If

            ' Second block: lead Chr(194) with second code n returns Chr(n); for example, 194 &
            ' 176 gives 176. It starts at 161, so pairs 194 & 128 through 194 & 160 are not listed
            ' and pass through as both characters.
            If test = Chr(194) & Chr(161) Then
                Return Chr(161)
            End If
            If test = Chr(194) & Chr(162) Then
                Return Chr(162)
            End If
            If test = Chr(194) & Chr(163) Then
                Return Chr(163)
            End If
            If test = Chr(194) & Chr(164) Then
                Return Chr(164)
            End If
            If test = Chr(194) & Chr(165) Then
                Return Chr(165)
            End If
            If test = Chr(194) & Chr(166) Then
                Return Chr(166)
            End If
            If test = Chr(194) & Chr(167) Then
                Return Chr(167)
            End If
            If test = Chr(194) & Chr(168) Then
                Return Chr(168)
            End If
            If test = Chr(194) & Chr(169) Then
                Return Chr(169)
            End If
            If test = Chr(194) & Chr(170) Then
                Return Chr(170)
            End If
            If test = Chr(194) & Chr(171) Then
                Return Chr(171)
            End If
            If test = Chr(194) & Chr(172) Then
                Return Chr(172)
            End If
            If test = Chr(194) & Chr(173) Then
                Return Chr(173)
            End If
            If test = Chr(194) & Chr(174) Then
                Return Chr(174)
            End If
            If test = Chr(194) & Chr(175) Then
                Return Chr(175)
            End If
            If test = Chr(194) & Chr(176) Then
                Return Chr(176)
            End If
            If test = Chr(194) & Chr(177) Then
                Return Chr(177)
            End If
            If test = Chr(194) & Chr(178) Then
                Return Chr(178)
            End If
            If test = Chr(194) & Chr(179) Then
                Return Chr(179)
            End If
            If test = Chr(194) & Chr(180) Then
                Return Chr(180)
            End If
            If test = Chr(194) & Chr(181) Then
                Return Chr(181)
            End If
            If test = Chr(194) & Chr(182) Then
                Return Chr(182)
            End If
            If test = Chr(194) & Chr(183) Then
                Return Chr(183)
            End If
            If test = Chr(194) & Chr(184) Then
                Return Chr(184)
            End If
            If test = Chr(194) & Chr(185) Then
                Return Chr(185)
            End If
            If test = Chr(194) & Chr(186) Then
                Return Chr(186)
            End If
            If test = Chr(194) & Chr(187) Then
                Return Chr(187)
            End If
            If test = Chr(194) & Chr(188) Then
                Return Chr(188)
            End If
            If test = Chr(194) & Chr(189) Then
                Return Chr(189)
            End If
            If test = Chr(194) & Chr(190) Then
                Return Chr(190)
            End If
            ' 194 & 191 is the last mapped pair; any other text reaches the fall-through return
            ' below.
            If test = Chr(194) & Chr(191) Then
                Return Chr(191)
            End If
            ' Unrecognised text, including an empty match, is returned exactly as matched, so the
            ' replacement leaves that stretch of the input untouched.
            Return m.Groups(0).Value
        Catch ex As Exception
            ' Logs a fixed message without the exception details, so the log shows that an
            ' evaluation failed but not which match failed or why.
            MyLog("Error...MatchEvaluator2")
            ' Returning an empty string makes the replacement drop the matched text entirely
            ' rather than keep it.
            Return ""
        End Try
    End Function

End Class

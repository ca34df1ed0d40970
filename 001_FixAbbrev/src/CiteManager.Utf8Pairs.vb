' Collapses two-character sequences into the single character they stand for in a fixed table, for
' use inside the CiteManager user control. The one function has the shape of a Regex
' MatchEvaluator. It takes a whole match, looks the pair up, and returns either the replacement
' character or the match text unchanged. It keeps no state between calls, so matches can be
' handled in any number and order.
Imports System.Text.RegularExpressions
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Word

Partial Public Class CiteManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Reads the whole match text (group 0) and returns one character for a listed pair. A pair
    ''' starting with 195 maps to its second value plus 64, and a pair starting with 194 maps to its
    ''' second value unchanged. Because the signature fits the MatchEvaluator delegate,
    ''' Regex.Replace can pass it each match in turn.
    ''' </summary>
    Private Function Utf8PairEvaluator(ByVal m As Match) As String
        ' Any exception in the lookup is caught below, so a replace over a whole text does not
        ' stop part way on one bad match.
        Try
            ' Chr converts values 128 to 255 through the current culture's ANSI code page, so the
            ' exact characters compared and returned depend on that code page; the table's
            ' relation holds on the code values. A match that is not one of the listed
            ' two-character strings reaches Case Else.
            Select Case m.Groups(0).Value
                ' First block: lead 195 with a second value from 128 to 191 gives 192 to 255. For
                ' example, 195 then 128 gives 128 + 64 = 192.
                Case Chr(195) & Chr(128) : Return Chr(192)
                Case Chr(195) & Chr(129) : Return Chr(193)
                Case Chr(195) & Chr(130) : Return Chr(194)
                ' Here the result is 195 itself, the same value as the lead of this block, so the
                ' output can again contain that lead character.
                Case Chr(195) & Chr(131) : Return Chr(195)
                Case Chr(195) & Chr(132) : Return Chr(196)
                Case Chr(195) & Chr(133) : Return Chr(197)
                Case Chr(195) & Chr(134) : Return Chr(198)
                Case Chr(195) & Chr(135) : Return Chr(199)
                Case Chr(195) & Chr(136) : Return Chr(200)
                Case Chr(195) & Chr(137) : Return Chr(201)
                Case Chr(195) & Chr(138) : Return Chr(202)
                Case Chr(195) & Chr(139) : Return Chr(203)
                Case Chr(195) & Chr(140) : Return Chr(204)
                Case Chr(195) & Chr(141) : Return Chr(205)
                Case Chr(195) & Chr(142) : Return Chr(206)
                Case Chr(195) & Chr(143) : Return Chr(207)
                Case Chr(195) & Chr(144) : Return Chr(208)
                Case Chr(195) & Chr(145) : Return Chr(209)
                Case Chr(195) & Chr(146) : Return Chr(210)
                Case Chr(195) & Chr(147) : Return Chr(211)
                Case Chr(195) & Chr(148) : Return Chr(212)
                Case Chr(195) & Chr(149) : Return Chr(213)
                Case Chr(195) & Chr(150) : Return Chr(214)
                Case Chr(195) & Chr(151) : Return Chr(215)
                Case Chr(195) & Chr(152) : Return Chr(216)
                Case Chr(195) & Chr(153) : Return Chr(217)
                Case Chr(195) & Chr(154) : Return Chr(218)
                Case Chr(195) & Chr(155) : Return Chr(219)
                Case Chr(195) & Chr(156) : Return Chr(220)
                Case Chr(195) & Chr(157) : Return Chr(221)
                Case Chr(195) & Chr(158) : Return Chr(222)
                Case Chr(195) & Chr(159) : Return Chr(223)
                Case Chr(195) & Chr(160) : Return Chr(224)
                Case Chr(195) & Chr(161) : Return Chr(225)
                Case Chr(195) & Chr(162) : Return Chr(226)
                Case Chr(195) & Chr(163) : Return Chr(227)
                Case Chr(195) & Chr(164) : Return Chr(228)
                Case Chr(195) & Chr(165) : Return Chr(229)
                Case Chr(195) & Chr(166) : Return Chr(230)
                Case Chr(195) & Chr(167) : Return Chr(231)
                Case Chr(195) & Chr(168) : Return Chr(232)
                ' Worked case: 195 then 169 gives 169 + 64 = 233.
                Case Chr(195) & Chr(169) : Return Chr(233)
                Case Chr(195) & Chr(170) : Return Chr(234)
                Case Chr(195) & Chr(171) : Return Chr(235)
                Case Chr(195) & Chr(172) : Return Chr(236)
                Case Chr(195) & Chr(173) : Return Chr(237)
                Case Chr(195) & Chr(174) : Return Chr(238)
                Case Chr(195) & Chr(175) : Return Chr(239)
                Case Chr(195) & Chr(176) : Return Chr(240)
                Case Chr(195) & Chr(177) : Return Chr(241)
                Case Chr(195) & Chr(178) : Return Chr(242)
                Case Chr(195) & Chr(179) : Return Chr(243)
                Case Chr(195) & Chr(180) : Return Chr(244)
                Case Chr(195) & Chr(181) : Return Chr(245)
                Case Chr(195) & Chr(182) : Return Chr(246)
                Case Chr(195) & Chr(183) : Return Chr(247)
                Case Chr(195) & Chr(184) : Return Chr(248)
                Case Chr(195) & Chr(185) : Return Chr(249)
                Case Chr(195) & Chr(186) : Return Chr(250)
                Case Chr(195) & Chr(187) : Return Chr(251)
                Case Chr(195) & Chr(188) : Return Chr(252)
                Case Chr(195) & Chr(189) : Return Chr(253)
                Case Chr(195) & Chr(190) : Return Chr(254)
                Case Chr(195) & Chr(191) : Return Chr(255)
                ' Second block: lead 194 keeps the second value, but only for 161 to 191. A 194
                ' pair whose second value is from 128 to 160 is not listed, so it falls to Case
                ' Else and comes back unchanged.
                Case Chr(194) & Chr(161) : Return Chr(161)
                Case Chr(194) & Chr(162) : Return Chr(162)
                Case Chr(194) & Chr(163) : Return Chr(163)
                Case Chr(194) & Chr(164) : Return Chr(164)
                Case Chr(194) & Chr(165) : Return Chr(165)
                Case Chr(194) & Chr(166) : Return Chr(166)
                Case Chr(194) & Chr(167) : Return Chr(167)
                Case Chr(194) & Chr(168) : Return Chr(168)
                Case Chr(194) & Chr(169) : Return Chr(169)
                Case Chr(194) & Chr(170) : Return Chr(170)
                Case Chr(194) & Chr(171) : Return Chr(171)
                Case Chr(194) & Chr(172) : Return Chr(172)
                Case Chr(194) & Chr(173) : Return Chr(173)
                Case Chr(194) & Chr(174) : Return Chr(174)
                Case Chr(194) & Chr(175) : Return Chr(175)
                Case Chr(194) & Chr(176) : Return Chr(176)
                Case Chr(194) & Chr(177) : Return Chr(177)
                Case Chr(194) & Chr(178) : Return Chr(178)
                Case Chr(194) & Chr(179) : Return Chr(179)
                Case Chr(194) & Chr(180) : Return Chr(180)
                Case Chr(194) & Chr(181) : Return Chr(181)
                Case Chr(194) & Chr(182) : Return Chr(182)
                Case Chr(194) & Chr(183) : Return Chr(183)
                Case Chr(194) & Chr(184) : Return Chr(184)
                Case Chr(194) & Chr(185) : Return Chr(185)
                Case Chr(194) & Chr(186) : Return Chr(186)
                Case Chr(194) & Chr(187) : Return Chr(187)
                Case Chr(194) & Chr(188) : Return Chr(188)
                Case Chr(194) & Chr(189) : Return Chr(189)
                Case Chr(194) & Chr(190) : Return Chr(190)
                Case Chr(194) & Chr(191) : Return Chr(191)
                ' Unlisted text is returned as is, including a match longer or shorter than two
                ' characters or an empty match, so the replace leaves it in place.
                Case Else : Return m.Groups(0).Value
            End Select
        Catch ex As Exception
            ' On failure the error is logged and an empty string is returned, which removes the
            ' matched text from the result instead of keeping it.
            MyLog("Error...MatchEvaluator2")
            Return ""
        End Try
    End Function
End Class

' Stand-in for the Windows library SHLWAPI's ColorRGBToHLS / ColorHLSToRGB (not on Mono): the same integer
' 0 to 240 hue, luminance and saturation conversions, used by Infrastructure.KsFunction where SHLWAPI is absent.
Friend Module ShlwapiStandIn

    Friend Sub RGBToHLS(ByVal clrRGB As Integer, ByRef pwHue As Short, ByRef pwLuminance As Short, ByRef pwSaturation As Short)
        Dim r As Integer = clrRGB And &HFF, g As Integer = (clrRGB >> 8) And &HFF, b As Integer = (clrRGB >> 16) And &HFF
        Dim mx As Integer = Math.Max(r, Math.Max(g, b)), mn As Integer = Math.Min(r, Math.Min(g, b)), d As Integer = mx - mn
        Dim l As Integer = ((mx + mn) * 240 + 255) \ 510, h As Integer = 160, s As Integer = 0
        If d > 0 Then
            Dim sum As Integer = If(l <= 120, mx + mn, 510 - mx - mn)
            s = (sum \ 2 + d * 240) \ sum
            Dim rn As Integer = (d \ 2 + (mx - r) * 40) \ d, gn As Integer = (d \ 2 + (mx - g) * 40) \ d, bn As Integer = (d \ 2 + (mx - b) * 40) \ d
            h = If(r = mx, bn - gn, If(g = mx, 80 + rn - bn, 160 + gn - rn))
            If h < 0 Then h += 240 Else If h > 240 Then h -= 240
        End If
        pwHue = CShort(h) : pwLuminance = CShort(l) : pwSaturation = CShort(Math.Min(s, 240))
    End Sub

    Friend Function HLSToRGB(ByVal wHue As Short, ByVal wLuminance As Short, ByVal wSaturation As Short) As Integer
        Dim l As Integer = wLuminance, s As Integer = wSaturation
        If s = 0 Then Return (l * 255 \ 240) * &H10101
        Dim m2 As Integer = If(l <= 120, (l * (240 + s) + 120) \ 240, l + s - (l * s + 120) \ 240), m1 As Integer = 2 * l - m2
        Dim part = Function(hue As Integer) As Integer
                       hue = (hue + 240) Mod 240
                       Dim n As Integer = If(hue < 40, m1 + ((m2 - m1) * hue + 20) \ 40, If(hue < 120, m2, If(hue < 160, m1 + ((m2 - m1) * (160 - hue) + 20) \ 40, m1)))
                       Return Math.Min(255, Math.Max(0, (n * 255 + 120) \ 240))
                   End Function
        Return part(wHue + 80) Or (part(wHue) << 8) Or (part(wHue - 80) << 16)
    End Function

End Module

' Converts a hue in degrees, with saturation and lightness from 0 to 1, into an RGB value using
' the usual HSL formulas. Each channel is scaled to 0–255, rounded, and clamped by the RGB
' constructor.
Namespace MAP
    Public Class ColorSpaceConversions

        Public Shared Function HSLtoRGB(ByVal h As Double, ByVal s As Double, ByVal l As Double) As RGB
            Dim q As Double, p As Double, hk As Double
            Dim tC As Double(), i As Integer
            Dim color As RGB

            ' With zero saturation the colour is grey, so all three channels take lightness × 255,
            ' e.g. l = 0.4 gives (102, 102, 102).
            If s = 0 Then
                color = New RGB(Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (l * 255)))), Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (l * 255)))), Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (l * 255)))))
                Return color
            End If

            If l < 0.5 Then
                q = l * (1 + s)
            Else
                q = l + s - (l * s)
            End If

            ' q and p bound each channel. For h = 120, s = 1, l = 0.4: q = 0.8, p = 0, giving (0,
            ' 204, 0).
            p = 2 * l - q
            hk = h / 360

            tC = New Double(2) {}

            tC(0) = hk + (1 / 3)
            tC(1) = hk
            tC(2) = hk - (1 / 3)

            ' Each channel's hue is wrapped back into 0–1 once, then mapped piecewise: a rise
            ' below 1/6, q up to 1/2, a fall up to 2/3, p otherwise.
            For i = 0 To 2

                If tC(i) < 0 Then
                    tC(i) += 1
                End If

                If tC(i) > 1 Then
                    tC(i) -= 1
                End If

                If (tC(i) * 6) < 1 Then
                    tC(i) = p + (q - p) * 6 * tC(i)
                ElseIf (tC(i) * 2) < 1 Then
                    tC(i) = q
                ElseIf (tC(i) * 3) < 2 Then
                    tC(i) = p + (q - p) * ((2 / 3) - tC(i)) * 6
                Else
                    tC(i) = p
                End If

            Next

            color = New RGB(Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (tC(0) * 255)))), Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (tC(1) * 255)))), Convert.ToInt32(Double.Parse(String.Format("{0:0.00}", (tC(2) * 255)))))
            Return color
        End Function

    End Class
End Namespace

''' <summary>
''' Camarilla pivot levels from one session's close, high and low: each level sits a share of the
''' range (H - L) times 1.1 from the close (H4/L4 a half, H3/L3 a quarter, H2/L2 a sixth, H1/L1 a
''' twelfth), and H5 = C * H / L with L5 = 2C - H5.
''' Example C=100, H=110, L=90: H4=111, H3=105.5, H2=103.667, H1=101.833, L4=89, L3=94.5,
''' H5=122.222, L5=77.778.
''' </summary>
Module Levels

    Public Sub CamarillaLevels(ByVal fClose As Single, ByVal fHigh As Single, ByVal fLow As Single, _
                               ByRef fH5 As Single, ByRef fH4 As Single, ByRef fH3 As Single, ByRef fH2 As Single, ByRef fH1 As Single, _
                               ByRef fL5 As Single, ByRef fL4 As Single, ByRef fL3 As Single, ByRef fL2 As Single, ByRef fL1 As Single)
        Dim fRange As Single = (fHigh - fLow) * 1.1!

        CamarillaLevels(fClose, fHigh, fLow, fH3, fH4, fL3, fL4)
        fH2 = fClose + fRange / 6
        fH1 = fClose + fRange / 12
        fL2 = fClose - fRange / 6
        fL1 = fClose - fRange / 12
        fH5 = fClose * fHigh / fLow
        fL5 = fClose - (fH5 - fClose)
    End Sub

    Public Sub CamarillaLevels(ByVal fClose As Single, ByVal fHigh As Single, ByVal fLow As Single, _
                               ByRef fH3 As Single, ByRef fH4 As Single, ByRef fL3 As Single, ByRef fL4 As Single)
        Dim fRange As Single = (fHigh - fLow) * 1.1!

        fH4 = fClose + fRange / 2
        fH3 = fClose + fRange / 4
        fL3 = fClose - fRange / 4
        fL4 = fClose - fRange / 2
    End Sub

End Module

''' <summary>
''' Terms of the economic optimisation of cable sizes (IEC 60287-3-2). I in A, l in m, S in mm²,
''' rho20 in ohm·m, energy price per kWh, demand price per kW a year, rates in %, weights in kg/km.
''' </summary>
Public Class Formulas

    ' Yearly growth of load and energy price, discounted.
    Public Function r(ByVal a As Double, ByVal b As Double, ByVal i As Double) As Double
        Return (1 + a / 100) ^ 2 * (1 + b / 100) / (1 + i / 100)
    End Function

    ' Sum of the N yearly factors r; N where r = 1.
    Public Function Q(ByVal r As Double, ByVal N As Double) As Double
        If r = 1 Then Return N
        Return (1 - r ^ N) / (1 - r)
    End Function

    ' Hours of operation a year.
    Public Function T(ByVal horasDiarias As Double, ByVal diasAnuales As Double) As Double
        Return horasDiarias * diasAnuales
    End Function

    Public Function F(ByVal Np As Double, ByVal Nc As Double, ByVal T As Double, ByVal P As Double, ByVal D As Double, ByVal Q As Double, ByVal i As Double) As Double
        Return Np * Nc * (T * P + D) * Q / (1 + i / 100) / 1000
    End Function

    ' Mean conductor temperature.
    Public Function teta_m(ByVal tetaMax As Double, ByVal tetaAmb As Double) As Double
        Return (tetaMax - tetaAmb) / 3 + tetaAmb
    End Function

    ' Economic section in mm².
    Public Function Sec(ByVal I As Double, ByVal F As Double, ByVal rho20 As Double, ByVal B As Double, ByVal alfa20 As Double, ByVal tetaM As Double, ByVal A As Double) As Double
        Return 1000 * Math.Sqrt(I ^ 2 * F * rho20 * B * (1 + alfa20 * (tetaM - 20)) / A)
    End Function

    ' Resistance in ohm/m of a section S in mm².
    Public Function R_Sec(ByVal rho20 As Double, ByVal B As Double, ByVal alfa20 As Double, ByVal tetaM As Double, ByVal S As Double) As Double
        Return rho20 * B * (1 + alfa20 * (tetaM - 20)) / S * 1000000.0
    End Function

    ' Cost of the losses.
    Public Function CJ(ByVal I As Double, ByVal R As Double, ByVal l As Double, ByVal F As Double) As Double
        Return I ^ 2 * R * l * F
    End Function

    ' Cost of the installation.
    Public Function CI(ByVal A As Double, ByVal l As Double, ByVal S As Double, ByVal n As Double) As Double
        Return A * l * S * n
    End Function

    Public Function CT(ByVal CI As Double, ByVal CJ As Double) As Double
        Return CI + CJ
    End Function

    ' Payback time; 0 where the losses are equal.
    Public Function TRI(ByVal CIo As Double, ByVal CIt As Double, ByVal CJo As Double, ByVal CJt As Double, ByVal N As Double) As Double
        If CJo = CJt Then Return 0
        Return (CIo - CIt) / ((CJt - CJo) / N)
    End Function

    ' CO2 saved by the lower losses.
    Public Function Z1(ByVal N As Double, ByVal Np As Double, ByVal Nc As Double, ByVal I As Double, ByVal Rt As Double, ByVal Ro As Double, ByVal T As Double, ByVal l As Double, ByVal K1 As Double) As Double
        Return N * Np * Nc * I ^ 2 * (Rt - Ro) * l * T / 1000 * K1
    End Function

    ' CO2 of the extra conductor material.
    Public Function Z2(ByVal Np As Double, ByVal pt As Double, ByVal po As Double, ByVal l As Double, ByVal K2 As Double) As Double
        Return Np * (po - pt) * l / 1000 * K2
    End Function

    Public Function Z(ByVal Z1 As Double, ByVal Z2 As Double) As Double
        Return Z1 - Z2
    End Function

End Class

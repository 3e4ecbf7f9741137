Imports System.Globalization
Imports System.Threading

''' <summary>
''' Switches the calling thread's number format between the user's regional settings and the
''' program's working formats.
''' </summary>
Public Class Culture

    ' The culture the program started with, taken the first time the class is used.
    Private Shared ReadOnly cultureInicial As CultureInfo = Thread.CurrentThread.CurrentCulture

    ' The user's regional settings, under which Access turns text into numbers.
    Public Sub cultureCurrent()
        Thread.CurrentThread.CurrentCulture = cultureInicial
    End Sub

    ' The working format: "," as decimal and "." as group separator.
    Public Sub cultureSetFormat()
        Thread.CurrentThread.CurrentCulture = creaCulture(",", ".")
    End Sub

    ' "." as decimal and "," as group separator.
    Public Sub cultureSetFormat2()
        Thread.CurrentThread.CurrentCulture = creaCulture(".", ",")
    End Sub

    Private Function creaCulture(ByVal separadorDecimal As String, ByVal separadorGrupo As String) As CultureInfo
        Dim formato As CultureInfo = CType(cultureInicial.Clone(), CultureInfo)
        formato.NumberFormat.NumberDecimalSeparator = separadorDecimal
        formato.NumberFormat.NumberGroupSeparator = separadorGrupo
        Return formato
    End Function

End Class

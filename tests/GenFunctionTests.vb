Imports Xunit

Public Class GenFunctionTests

    <Fact>
    Public Sub ConvertToDate_ParsesOnlyTheExactFormat()
        Dim genFun As New GenFunction
        Dim dte As DateTime
        ' Example: "02:15:00 PM" with "tt" gives 14:15.
        Assert.True(genFun.ConvertToDate("05/12/2026 02:15:00 PM", dte, "dd/MM/yyyy hh:mm:ss tt"))
        Assert.Equal(New DateTime(2026, 12, 5, 14, 15, 0), dte)

        Assert.False(genFun.ConvertToDate("", dte, "dd/MM/yyyy hh:mm:ss tt"))
        Assert.False(genFun.ConvertToDate("2026-12-05 14:15:00", dte, "dd/MM/yyyy hh:mm:ss tt"))
        Assert.Equal(New DateTime(2026, 12, 5, 14, 15, 0), dte)
    End Sub

End Class

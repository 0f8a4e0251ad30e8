Imports Cyroren.BiaoZhuSB

Public Class BiaoZhuSBTests
    <Fact>
    Public Sub CText1UpperCases()
        ' Only the letter changes case.
        Assert.Equal("2C25", CText_1("2c25"))
    End Sub

    <Fact>
    Public Sub BarGroupOperators()
        Dim A As New Gjing(4, "C", 25)
        ' Equality ignores the count SL (4 against 9) but compares JB and ZJ.
        Assert.True(A = New Gjing(9, "C", 25))
        Assert.True(A <> New Gjing(4, "B", 25))
        Assert.True(A <> New Gjing(4, "C", 20))
        ' Subtraction returns a new group and leaves A at 4; counts may go negative, as 1 - 2
        ' gives -1.
        Dim B = A - 3
        Assert.Equal(1, B.SL)
        Assert.Equal(4, A.SL)
        Assert.Equal(-1, (B - 2).SL)
        ' Copy is expected to carry all five fields; a group of count 0 copies to Nothing.
        Dim C As Gjing = New Gjing(2, "C", 20, "T", 1).Copy
        Assert.Equal({"2", "C", "20", "T", "1"}, {CStr(C.SL), C.JB, CStr(C.ZJ), C.Type, CStr(C.Pai)})
        Assert.Null(New Gjing(0, "C", 20).Copy)
    End Sub

    <Fact>
    Public Sub GetPaiTakesBarsRowByRow()
        Dim S As New GjingS()
        S.Add(New Gjing(3, "C", 25))
        S.Add(New Gjing(5, "C", 20))
        Assert.Equal(8, S.Sum)
        Dim k = 4
        ' k is ByRef: 4 bars take all 3 of the first group and 1 of the second, k drops to 0, and
        ' S is left with 0 and 4.
        Dim row = S.GetPai(k)
        Assert.Equal(0, k)
        Assert.Equal({3, 1}, row.List.Select(Function(g) g.SL))
        Assert.Equal({25.0F, 20.0F}, row.List.Select(Function(g) g.ZJ))
        Assert.Equal({0, 4}, S.List.Select(Function(g) g.SL))
        k = 6
        ' Asking for 6 when only 4 remain still returns a row of 4, and k is expected to end at 0.
        row = S.GetPai(k)
        Assert.Equal(4, row.Sum)
        Assert.Equal(0, k)
        Assert.Equal(0, S.Sum)
        k = 2
        ' From an emptied set, List is Nothing and k keeps its 2.
        Assert.Null(S.GetPai(k).List)
        Assert.Equal(2, k)
    End Sub

    <Fact>
    Public Sub FieldsSetDirectly()
        ' Text joins JB and ZJ, but a zero ZJ gives "".
        Assert.Equal("A6", New Jb_Zj With {.JB = "A", .ZJ = 6}.Text)
        Assert.Equal("", New Jb_Zj With {.JB = "A", .ZJ = 0}.Text)
        ' H is expected to be H2 when it is non-zero and to fall back to H1 otherwise.
        Assert.Equal(500, New Jiemian With {.H1 = 300, .H2 = 500}.H)
        Assert.Equal(300, New Jiemian With {.H1 = 300, .H2 = 0}.H)
    End Sub
End Class

' Parses annotation text into value records and formats them back into text. Most parsers take the
' text ByRef, find the first match of a pattern, fill fields from named groups through Val, and
' then cut the matched text out of the caller's string. A caller can therefore run several parsers
' over one string in turn, with each parser consuming its own part. Gjing holds one SL/JB/ZJ
' entry, GjingS collects such entries, and GetPai draws a requested count out of them. Every
' pattern, group name and separator is the value of a Key.键 call with a fixed index.
Imports System.Text.RegularExpressions

Public Class BiaoZhuSB

    ''' <summary>
    ''' Builds the result from the first match of the Key.键(1110) pattern, or "" if there is none.
    ''' If the Key.键(1170) pattern also matches, its text is taken out of that result and put at the
    ''' front. Matches of the Key.键(1182) pattern are then stripped and the result is trimmed. Txt
    ''' is ByVal, so the caller's string is not changed.
    ''' </summary>
    Public Shared Function Get_Lname(ByVal Txt As String) As String
        Dim reg As String = Key.键(1110)
        Dim str As String = ""
        If Regex.IsMatch(Txt, reg) Then
            Dim m As Match = Regex.Match(Txt, reg)
            str = m.Value
        End If
        Get_Lname = ""
        reg = Key.键(1170)
        If Regex.IsMatch(Txt, reg) Then
            Dim m As Match = Regex.Match(Txt, reg)
            str = str.Replace(m.Value, "")
            str = m.Value & str
        End If

        Dim rege As New Regex(Key.键(1182))
        str = rege.Replace(str, "")

        Return Trim(str)
    End Function

    ''' <summary>
    ''' Returns Nothing when the pattern does not match. Otherwise it returns the matched text split
    ''' on the Key.键(1278) separator. String.Replace then removes every occurrence of that text from
    ''' the caller's Txt, not just the first one.
    ''' </summary>
    Public Shared Function GetCommand_1(ByRef Txt As String) As String()
        GetCommand_1 = Nothing
        Dim reg As String = Key.键(1202)
        If Regex.IsMatch(Txt, reg) Then
            Dim m As Match = Regex.Match(Txt, reg)
            Dim str As String = m.Value
            GetCommand_1 = Split(str, Key.键(1278))
            Txt = Txt.Replace(str, "")
        End If
    End Function

    Public Shared Function CText_1(ByVal Txt As String) As String
        CText_1 = UCase(Txt)
    End Function

    ''' <summary>
    ''' Each loop pass reads the current first match of reg as a number. It then rewrites only the
    ''' first match of the second pattern rg, so the loop ends only once those rewrites leave no
    ''' match of reg. Text with no match yields {0}, never an empty array.
    ''' </summary>
    Public Shared Function GetIntS(ByVal txt As String) As Integer()
        Dim reg As String = Key.键(1284)
        Dim li As New Generic.List(Of Integer)

        Dim rg As Regex = New Regex(Key.键(1294))
        While Regex.IsMatch(txt, reg)
            Dim m As Match = Regex.Match(txt, reg)
            Dim Gj_Count As String = m.Value
            ' Val reads only the leading numeric part, so a match with no leading digits adds 0.
            li.Add(Val(Gj_Count))
            txt = rg.Replace(txt, Key.键(1304), 1)
        End While
        If li.Count = 0 Then
            Return {0}
        Else
            Return li.ToArray
        End If
    End Function

    ''' <summary>
    ''' 半成品标注中用的雕刻记录
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Public Structure Jb_Zj
        Public JB As String
        Public ZJ As Single
        ''' <summary>
        ''' A ByRef constructor argument is not modified, because the Text setter only reads its
        ''' value.
        ''' </summary>
        Sub New(ByRef txt As String)
            Text = txt
        End Sub

        Public Property Text As String
            Get
                ' A record with ZJ of 0 or less formats as "", so a failed parse round-trips to
                ' empty text.
                If ZJ > 0 Then
                    Return JB & ZJ
                Else
                    Return ""
                End If
            End Get
            Set(value As String)
                ' Fields are reset first, so text that matches neither pattern leaves JB empty and
                ' ZJ at 0.
                JB = ""
                ZJ = 0
                Dim reg As String = Key.键(1310)
                Dim reg2 As String = Key.键(1386)
                If Regex.IsMatch(value, reg) Then
                    Dim g As Match = Regex.Match(value, reg)
                    ZJ = Val(g.Groups(Key.键(1454)).Value)
                    JB = g.Groups(Key.键(1460)).Value.ToUpper
                ElseIf Regex.IsMatch(value, reg2) Then
                    Dim g As Match = Regex.Match(value, reg2)
                    ZJ = Val(g.Groups(Key.键(1466)).Value)
                    ' The second pattern carries a number instead of a letter, and it is mapped
                    ' onto a capital letter: 1 gives Chr(65) "A", and 3 gives "C".
                    JB = Chr(64 + Val(g.Groups(Key.键(1472)).Value))
                End If
            End Set
        End Property
    End Structure

    ''' <summary>
    ''' 孔径
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Structure Gjing
        ''' <summary>
        ''' Equality compares only JB and ZJ, so entries with different SL, Type or Pai still count
        ''' as equal.
        ''' </summary>
        Public Shared Operator =(ByVal A As Gjing, ByVal B As Gjing) As Boolean
            If A.JB = B.JB And A.ZJ = B.ZJ Then Return True
            Return False
        End Operator
        Public Shared Operator <>(ByVal A As Gjing, ByVal B As Gjing) As Boolean
            If A = B Then
                Return False
            Else
                Return True
            End If
        End Operator
        Sub New(ByVal s As Integer, ByVal j As String, ByVal z As Single)
            SL = s
            JB = j
            ZJ = z
        End Sub
        Sub New(ByVal s As Integer, ByVal j As String, ByVal z As Single, ByVal ty As String, ByVal p As Integer)
            SL = s
            JB = j
            ZJ = z
            Type = ty
            Pai = p
        End Sub
        ''' <summary>
        ''' Passing Nothing leaves every field at its default. The t flag chooses the typed pattern
        ''' (SetText1) over the plain one (SetText).
        ''' </summary>
        Sub New(ByRef txt As String, Optional ByVal t As Boolean = False)
            If txt IsNot Nothing Then
                If t Then
                    SetText1(txt)
                Else
                    SetText(txt)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Returns a boxed copy with all five fields, or Nothing when SL is 0 or negative.
        ''' </summary>
        Public ReadOnly Property Copy As Object
            Get
                If SL > 0 Then
                    Return New Gjing(SL, JB, ZJ, Type, Pai)
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Public Type As String
        Public ReadOnly Property Text As String
            Get
                Text = ""
                If ZJ > 0 Then
                    ' SL is left out when it is 0, and the whole text is "" unless ZJ is positive.
                    ' Type is added only when it equals one of three specific Key.键 values: two of
                    ' them become a prefix, and the third wraps the text between two other values.
                    Text = If(SL > 0, SL, "") & JB & ZJ
                    If Type = Key.键(1478) Or Type = Key.键(1484) Then
                        Text = Type & Text
                    End If
                    If Type = Key.键(1490) Then
                        Text = Key.键(1496) & Text & Key.键(1502)
                    End If
                End If
            End Get
        End Property

        Public SL As Integer
        Public JB As String
        Public ZJ As Single
        Public Pai As Integer
        ''' <summary>
        ''' 滤掉文本
        ''' </summary>
        ''' <param name="txt"></param>
        ''' <remarks></remarks>
        Public Sub SetText(ByRef txt As String)
            Dim reg As String = Key.键(1508)
            If Regex.IsMatch(txt, reg) Then
                Dim gj As Match = Regex.Match(txt, reg)
                SL = Val(gj.Groups(Key.键(1620)).Value)
                JB = gj.Groups(Key.键(1626)).Value.ToUpper
                ZJ = Val(gj.Groups(Key.键(1632)).Value)
                ' Type is set only when that optional group captured something; otherwise the
                ' earlier Type stays.
                If gj.Groups(Key.键(1638)).Value <> "" Then Type = Key.键(1644)
                Dim rg As Regex = New Regex(reg)
                ' Only the first occurrence of the match is removed from the caller's text, unlike
                ' the String.Replace calls elsewhere that remove every occurrence.
                txt = rg.Replace(txt, "", 1)
            End If
        End Sub
        ''' <summary>
        ''' 有类型的
        ''' </summary>
        ''' <param name="txt"></param>
        ''' <remarks></remarks>
        Public Sub SetText1(ByRef txt As String)
            Dim reg As String = Key.键(1650)
            If Regex.IsMatch(txt, reg) Then
                Dim gj As Match = Regex.Match(txt, reg)
                Type = gj.Groups(Key.键(1770)).Value.ToUpper
                SL = Val(gj.Groups(Key.键(1776)).Value)
                JB = gj.Groups(Key.键(1782)).Value.ToUpper
                ZJ = Val(gj.Groups(Key.键(1788)).Value)
                Dim rg As Regex = New Regex(reg)
                txt = rg.Replace(txt, "", 1)
            End If
        End Sub
        ''' <summary>
        ''' 减去一个某孔
        ''' </summary>
        ''' <param name="A"></param>
        ''' <param name="b">数量</param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Shared Operator -(ByVal A As Gjing, ByVal b As Integer) As Gjing
            ' A is a copy of the structure, so the caller's value changes only if the result is
            ' assigned back, as in List(i) -= k.
            A.SL -= b
            Return A
        End Operator
    End Structure

    ''' <summary>
    ''' Copying this structure copies the List reference, so copies share and modify the same list.
    ''' A default-constructed value has List = Nothing, and Text and Sum need it to be set first.
    ''' </summary>
    Public Structure GjingS

        Sub New(ByRef txt As String)
            List = New Generic.List(Of Gjing)
            If txt IsNot Nothing Then
                Me.SetText(txt)
            End If
        End Sub
        Public List As Generic.List(Of Gjing)

        Public ReadOnly Property Text As String
            Get
                Dim str(List.Count - 1) As String
                For i As Integer = 0 To List.Count - 1 Step 1
                    str(i) = List(i).Text
                Next

                ' Joins the Text of every entry, so an entry with ZJ 0 or less leaves an empty
                ' slot between separators.
                Return Join(str, Key.键(1794))
            End Get
        End Property

        Public ReadOnly Property Sum As Integer
            Get
                Return (From V In List Let r As Integer = V.SL Select r).Sum()
            End Get
        End Property

        Public Sub SetText(ByRef txt As String)
            Dim reg As String = Key.键(1800) & Key.键(1874)
            If Regex.IsMatch(txt, reg) Then
                Dim gj As Match = Regex.Match(txt, reg)
                Dim str As String = gj.Value
                ' Each piece goes to the Gjing text constructor with its default plain pattern. A
                ' piece that does not parse is still added, with SL, JB and ZJ at 0.
                Dim ss() As String = Split(str, Key.键(1954))
                For Each g As String In ss
                    Me.List.Add(New Gjing(g))
                Next
                Dim rg As Regex = New Regex(reg)
                txt = rg.Replace(txt, "", 1)
            End If
        End Sub

        ''' <summary>
        ''' Creates the list on first use, which lets GetPai add to a result built with no
        ''' arguments.
        ''' </summary>
        Public Sub Add(ByRef g As Gjing)
            If List Is Nothing Then
                List = New Generic.List(Of Gjing)
            End If
            List.Add(g)
        End Sub

        ''' <summary>
        ''' Takes k units from the entries in list order, lowering their SL and returning matching
        ''' pieces that carry JB, ZJ and Type (Pai stays 0). The caller's k is set to 0 on every
        ''' path that enters the loop, even when the list held fewer units than were asked for. If
        ''' Sum starts at 0, k is unchanged and the result has List = Nothing.
        ''' </summary>
        Public Function GetPai(ByRef k As Integer) As GjingS
            GetPai = Nothing
            Dim l As Gjing
            Dim result As New BiaoZhuSB.GjingS()

            If Me.Sum > 0 Then
                ' Each pass of the For loop handles one entry and then exits. For example, with SL
                ' 3,2 and k=4, the first pass takes 3 (k=1) and the second takes 1 from the next
                ' entry, leaving SL 0,1.
                Do Until k = 0
                    If Me.Sum = 0 Then
                        k = 0
                        Exit Do
                    End If
                    For i As Integer = 0 To List.Count - 1 Step 1
                        If List(i).SL > 0 Then

                            If List(i).SL >= k Then
                                List(i) -= k
                                l = New Gjing(k, List(i).JB, List(i).ZJ)
                                l.Type = List(i).Type
                                result.Add(l)
                                k = 0
                                Exit For
                            Else
                                Dim iSL As Integer = List(i).SL
                                k -= iSL
                                List(i) -= iSL
                                l = New Gjing(iSL, List(i).JB, List(i).ZJ)
                                l.Type = List(i).Type
                                result.Add(l)
                                ' A shortfall on the last index ends the request. For example,
                                ' with a single SL 2 and k=5, the result has 2 and k becomes 0.
                                If i = List.Count - 1 Then k = 0
                                Exit For
                            End If
                        End If
                    Next
                Loop
            End If
            Return result
        End Function

    End Structure

    ''' <summary>
    ''' 介面长高
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure Jiemian
        Public W, H1, H2 As Integer
        Public ReadOnly Property H As Integer
            Get
                ' The overall height is the larger of the two heights.
                Return Math.Max(H1, H2)
            End Get
        End Property
        Sub New(ByRef txt As String)
            Me.SetText(txt)
        End Sub
        Public ReadOnly Property Text As String
            Get
                If W <> 0 Then
                    ' Text is "" while W is 0, and the second height is written only when H2 is
                    ' positive.
                    Return W & Key.键(1960) & H1 & If(H2 > 0, Key.键(1966) & H2, "")
                End If
                Return ""
            End Get
        End Property
        Public Sub SetText(ByRef txt As String)
            Dim reg As String = Key.键(1972)
            If Regex.IsMatch(txt, reg) Then
                Dim gj As Match = Regex.Match(txt, reg)
                Dim Gj_Count As String = gj.Value
                W = Val(gj.Groups(Key.键(2056)).Value)
                H1 = Val(gj.Groups(Key.键(2062)).Value)
                H2 = Val(gj.Groups(Key.键(2068)).Value)
                ' The matched text is removed everywhere it occurs in the caller's string, not
                ' just at the match position.
                txt = txt.Replace(Gj_Count, "")
            End If

        End Sub
    End Structure

    ''' <summary>
    ''' 槽辜记录
    ''' </summary>
    ''' <remarks></remarks>
    <Serializable()> Structure Gujing
        ''' <summary>
        ''' When del is False, the text is parsed but the caller's string is left unchanged.
        ''' </summary>
        Sub New(ByRef txt As String, Optional del As Boolean = True)
            Me.SetText(txt, del)
        End Sub
        ''' <summary>
        ''' When a different second size is given, the full second part is written with JB2, ZJ2, J2
        ''' and Zi2. When only Zi2 differs and is positive, the text uses J2 and Zi2 around Zi.
        ''' Otherwise only Zi is written, plus J2 when it is nonzero. SL is a prefix only when it is
        ''' positive.
        ''' </summary>
        Public ReadOnly Property Text As String
            Get
                If ZJ = 0 Then Return ""
                Dim tx As String = JB & ZJ & Key.键(2074) & J1
                If (ZJ2 > 0) And (ZJ <> ZJ2) Then
                    tx = tx & Key.键(2080) & Zi & Key.键(2086) & JB2 & ZJ2 & Key.键(2094) & J2 & Key.键(2100) & Zi2 & Key.键(2106)
                ElseIf (Zi <> Zi2) And (Zi2 > 0) Then
                    tx = tx & Key.键(2112) & Zi & Key.键(2118) & J2 & Key.键(2126) & Zi2 & Key.键(2132)
                Else
                    tx = tx & If(J2 = 0, "", Key.键(2138) & J2) & Key.键(2144) & Zi & Key.键(2150)
                End If

                Return (If(SL > 0, SL, "") & tx)
            End Get
        End Property


        ''' <summary>
        ''' Text2 follows the same three cases as Text but starts without JB and ZJ, and its first
        ''' case writes J2 and Zi2 without JB2 and ZJ2.
        ''' </summary>
        Public ReadOnly Property Text2 As String
            Get
                If ZJ = 0 Then Return ""
                Dim tx As String = Key.键(2156) & J1
                If (ZJ2 > 0) And (ZJ <> ZJ2) Then
                    tx = tx & Key.键(2162) & J2 & Key.键(2168) & Zi2 & Key.键(2174)
                ElseIf (Zi <> Zi2) And (Zi2 > 0) Then
                    tx = tx & Key.键(2180) & Zi & Key.键(2186) & J2 & Key.键(2194) & Zi2 & Key.键(2200)
                Else
                    tx = tx & If(J2 = 0, "", Key.键(2206) & J2) & Key.键(2212) & Zi & Key.键(2218)
                End If

                Return (If(SL > 0, SL, "") & tx)
            End Get
        End Property


        ''' <summary>
        ''' Text3 follows the same three cases but never writes Zi or Zi2.
        ''' </summary>
        Public ReadOnly Property Text3 As String
            Get
                If ZJ = 0 Then Return ""
                Dim tx As String = JB & ZJ & Key.键(2224) & J1
                If (ZJ2 > 0) And (ZJ <> ZJ2) Then
                    tx = tx & Key.键(2230) & JB2 & ZJ2 & Key.键(2236) & J2
                ElseIf (Zi <> Zi2) And (Zi2 > 0) Then
                    tx = tx & Key.键(2242) & J2
                Else
                    tx = tx & If(J2 = 0, "", Key.键(2248) & J2)
                End If

                Return (If(SL > 0, SL, "") & tx)
            End Get
        End Property
        Public SL As Integer
        Public JB As String
        Public ZJ As Single
        Public J1 As Integer
        Public Zi As Integer
        Public JB2 As String
        Public ZJ2 As Single
        Public J2 As Integer
        Public Zi2 As Integer
        Public Sub SetText(ByRef txt As String, ByVal del As Boolean)
            Dim reg As String = Key.键(2254)
            Dim reg_1 As String = Key.键(2436)
            Dim a As String = reg_1 & Key.键(2598)
            Dim b As String = Key.键(2672)
            Dim c As String = Key.键(2836)
            ' reg_2 is built from pieces b and c around a fixed middle value. The patterns are
            ' tried in order, from the richest (reg_2) to a to reg, and only the first one that
            ' matches fills fields.
            Dim reg_2 As String = Key.键(3000) & b & Key.键(3024) & c
            If Regex.IsMatch(txt, reg_2) Then
                Dim gj As Match = Regex.Match(txt, reg_2)
                Dim Gj_Count As String = gj.Value
                SL = Val(gj.Groups(Key.键(3030)).Value)
                JB = UCase(gj.Groups(Key.键(3036)).Value)
                ZJ = Val(gj.Groups(Key.键(3042)).Value)
                J1 = Val(gj.Groups(Key.键(3048)).Value)
                Zi = Val(gj.Groups(Key.键(3054)).Value)
                ' An empty or zero group gives Zi = 2, and Zi2 below gets the same default.
                If Zi = 0 Then Zi = 2
                JB2 = UCase(gj.Groups(Key.键(3060)).Value)
                ZJ2 = Val(gj.Groups(Key.键(3066)).Value)
                J2 = Val(gj.Groups(Key.键(3072)).Value)
                Zi2 = Val(gj.Groups(Key.键(3078)).Value)
                If Zi2 = 0 Then Zi2 = 2
                If del Then
                    ' Matched text is replaced everywhere with a Key.键 value, while the reg branch
                    ' below replaces it with "".
                    txt = txt.Replace(Gj_Count, Key.键(3084))
                End If

            ElseIf Regex.IsMatch(txt, a) Then
                Dim gj As Match = Regex.Match(txt, a)
                Dim Gj_Count As String = gj.Value
                JB = UCase(gj.Groups(Key.键(3090)).Value)
                ZJ = Val(gj.Groups(Key.键(3096)).Value)
                J1 = Val(gj.Groups(Key.键(3102)).Value)
                Zi = Val(gj.Groups(Key.键(3108)).Value)
                If Zi = 0 Then Zi = 2
                J2 = Val(gj.Groups(Key.键(3114)).Value)
                Zi2 = Val(gj.Groups(Key.键(3120)).Value)
                If Zi2 = 0 Then Zi2 = 2
                If del Then
                    txt = txt.Replace(Gj_Count, Key.键(3126))
                End If
            ElseIf Regex.IsMatch(txt, reg) Then
                ' This branch sets neither SL nor JB2, ZJ2 or Zi2, so after construction they stay
                ' 0 and Text falls to its last case.
                Dim gj As Match = Regex.Match(txt, reg)
                Dim Gj_Count As String = gj.Value
                JB = UCase(gj.Groups(Key.键(3132)).Value)
                ZJ = Val(gj.Groups(Key.键(3138)).Value)
                J1 = Val(gj.Groups(Key.键(3144)).Value)
                J2 = Val(gj.Groups(Key.键(3150)).Value)
                Zi = Val(gj.Groups(Key.键(3156)).Value)
                If Zi = 0 Then Zi = 2
                If del Then
                    txt = txt.Replace(Gj_Count, "")
                End If
            End If
        End Sub
    End Structure

    <Serializable()> Public Structure ZhuBdao
        ''' <summary>
        ''' 起点
        ''' </summary>
        ''' <remarks></remarks>
        Public Sb As Long
        ''' <summary>
        ''' 终点
        ''' </summary>
        ''' <remarks></remarks>
        Public Eb As Long
        Sub New(ByRef txt As String)
            Me.SetText(txt)
        End Sub
        Public ReadOnly Property Text As String
            Get
                ' Dividing by 1000 undoes the scaling in SetText. For example, stored values 1200
                ' and 2500 print as 1.2 and 2.5 around the separator.
                Return (Sb / 1000) & Key.键(3162) & Eb / 1000
            End Get
        End Property
        Public Sub SetText(ByRef txt As String)
            Dim reg As String = Key.键(3168)
            If Regex.IsMatch(txt, reg) Then
                Dim gj As Match = Regex.Match(txt, reg)
                Dim Gj_Count As String = gj.Value
                Dim b As Double = Val(gj.Groups(Key.键(3258)).Value)
                Dim e As Double = Val(gj.Groups(Key.键(3264)).Value)
                ' The two numbers are ordered so that Sb ≤ Eb whatever order the text gives them
                ' in. They are scaled by 1000 so that three decimal places survive in the Long
                ' fields: "2.5" and "1.2" give Sb=1200 and Eb=2500.
                Me.Sb = Math.Min(b, e) * 1000
                Me.Eb = Math.Max(b, e) * 1000
                txt = txt.Replace(Gj_Count, "")
            End If
        End Sub
    End Structure
End Class

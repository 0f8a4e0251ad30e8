' Holds a polyline shape as an ordered vertex list plus a closed flag, and serves it to drawing,
' hit-testing, snapping and command-string export. Vertices come in through the XML constructor,
' the flat coordinate-array constructor or Add, and XMLstring writes the Shape/Point layout that
' the XML constructor reads. LineS turns PointS into segments, adding the closing edge only when
' Closed is set, and most geometric queries build on PointS or LineS. Draw picks pens by the Show
' mode and hands them to Draw2, which scales vertices by zoom through PointArray.
Imports System.Drawing.Drawing2D
Imports CadApplication.CADDraw

<Serializable()>
Public Class J_LineS : Inherits BaseShape

    ''' <summary>
    ''' Vertices in drawing order; the edge from the last vertex back to the first is never stored
    ''' but implied by _Closed. Every constructor creates this list.
    ''' </summary>
    Public PointS As List(Of PointF)
    Private _Closed As Boolean


    Public ReadOnly Property XMLstring As String
        Get
            ' Placeholders take the weight, the closed flag, the layer, the pen color in HTML form
            ' and the concatenated Point elements, in that order.
            Dim S As String = "<Shape Weight=""{0}"" Closed=""{1}"" Layer=""{2}"" PenColor=""{3}"">{4}</Shape>"
            Dim Str As String = ""
            For I As Integer = 0 To PointS.Count - 1
                ' Coordinates are written with String.Format in the invariant culture, as Val reads
                ' them back.
                Str &= String.Format(CultureInfo.InvariantCulture, "<Point X=""{0}"" Y=""{1}"" />", PointS(I).X, PointS(I).Y)
            Next

            XMLstring = String.Format(CultureInfo.InvariantCulture, S, Weight, Val(_Closed), Layer, Sharedsub.ToHtml(PenColor), Str)
        End Get
    End Property

    Public Sub New(ByVal xml As System.Xml.XmlNode)

        PointS = New List(Of PointF)


        ' Each attribute is optional; when one is absent, the value already on the object stays as
        ' it is.
        Dim Vl As System.Xml.XmlAttribute = xml.Attributes("Weight")
        If Vl IsNot Nothing Then Weight = Val(Vl.Value)
        Vl = xml.Attributes("Closed")
        If Vl IsNot Nothing Then Closed = (Val(Vl.Value) <> 0)
        Vl = xml.Attributes("Layer")
        If Vl IsNot Nothing Then Layer = Vl.Value
        Vl = xml.Attributes("PenColor")
        If Vl IsNot Nothing Then PenColor = Sharedsub.FromHtml(Vl.Value)
        PointS = New List(Of PointF)
        If xml.HasChildNodes Then
            ' Only children named Point are read, and any other child is skipped. A missing X or Y
            ' becomes 0, as does a value that Val cannot parse.
            For I As Integer = 0 To xml.ChildNodes.Count - 1
                If xml.ChildNodes(I).Name = "Point" Then
                    Dim GX As Single = 0
                    Dim GY As Single = 0
                    Vl = xml.ChildNodes(I).Attributes("X")
                    If Vl IsNot Nothing Then GX = Val(Vl.Value)
                    Vl = xml.ChildNodes(I).Attributes("Y")
                    If Vl IsNot Nothing Then GY = Val(Vl.Value)
                    PointS.Add(New PointF(GX, GY))
                End If
            Next
        End If
    End Sub
    Public Property Closed As Boolean
        Get
            Return _Closed
        End Get
        Set(ByVal value As Boolean)
            _Closed = value
        End Set
    End Property
    Public Sub New()
        MyBase.New()
        PointS = New List(Of PointF)
    End Sub
    ''' <summary>
    ''' p is late-bound. Anything that is not an array leaves an empty, open shape, and an array is
    ''' read as X0, Y0, X1, Y1 and so on.
    ''' </summary>
    Public Sub New(ByVal p As Object)
        MyBase.New()
        PointS = New List(Of PointF)
        If IsArray(p) = False Then Exit Sub
        ' At least four values, so two points, are needed; a shorter array leaves PointS empty.
        If p.Length > 3 Then
            For I As Integer = 0 To (UBound(p) - 1) / 2
                Add(p(I * 2), p(I * 2 + 1))
            Next
            ' With three or more points, a last point within 5 units of the first on both axes is
            ' taken as a closing click. For example, 0,0, 10,0, 10,10, 1,2 ends near (0,0), so the
            ' shape becomes closed and keeps three vertices.
            If p.Length > 5 Then
                If Math.Abs(PointS(0).X - PointS.Last.X) < 5 And Math.Abs(PointS(0).Y - PointS.Last.Y) < 5 Then
                    Closed = True
                    PointS.RemoveAt(PointS.Count - 1)
                End If
            End If
        End If
    End Sub
    Public Sub Add(ByVal X As Single, ByVal Y As Single)
        Add(New PointF(X, Y))
    End Sub
    Public Sub Add(ByVal Pt As PointF)
        PointS.Add(Pt)
    End Sub

    ''' <summary>
    ''' Each vertex P is reflected through F, the point that L.Line.RecentlyPt returns for it,
    ''' giving 2F − P. For example, P (2,3) with F (2,0) gives (2,−3). PointS itself is left
    ''' unchanged.
    ''' </summary>
    Public Function Mirror(ByVal L As J_Line) As List(Of PointF)
        Dim lst As New List(Of PointF)

        Dim dX As Single, dY As Single

        For cnt = 0 To PointS.Count - 1
            With L.Line.RecentlyPt(PointS(cnt))
                dX = .X - PointS(cnt).X
                dY = .Y - PointS(cnt).Y
                dX += .X
                dY += .Y
                lst.Add(New PointF(dX, dY))
            End With
        Next


        Return lst


    End Function

    ''' <summary>
    ''' Component-wise maxima give one corner of the axis-aligned bounding box; Max throws on an
    ''' empty PointS.
    ''' </summary>
    Public ReadOnly Property MaxPoint As PointF
        Get
            Dim resX = PointS.Max(Function(pt As PointF) pt.X)
            Dim resy = PointS.Max(Function(pt As PointF) pt.Y)
            Return New PointF(resX, resy)
        End Get
    End Property
    Public ReadOnly Property MinPoint As PointF
        Get
            Dim resX = PointS.Min(Function(pt As PointF) pt.X)
            Dim resy = PointS.Min(Function(pt As PointF) pt.Y)
            Return New PointF(resX, resy)
        End Get
    End Property
    ''' <summary>
    ''' Each access builds a new list. Fewer than two vertices give no segments, and Closed adds the
    ''' last-to-first edge.
    ''' </summary>
    Public ReadOnly Property LineS As List(Of X_Line)
        Get
            Dim lst As New List(Of X_Line)
            If PointS.Count > 1 Then
                For I As Integer = 0 To PointS.Count - 2
                    lst.Add(New X_Line(PointS(I), PointS(I + 1)))
                Next
                If _Closed Then
                    lst.Add(New X_Line(PointS(PointS.Count - 1), PointS(0)))
                End If
            End If
            Return lst
        End Get
    End Property
    ''' <summary>
    ''' ToArray copies the PointF structures, so scaling Arr leaves PointS untouched.
    ''' </summary>
    Public ReadOnly Property PointArray(Optional ByVal Z As Single = 1.0F) As PointF()
        Get
            Dim Arr As PointF() = PointS.ToArray
            If Z <> 1 Then
                For I As Integer = 0 To PointS.Count - 1
                    Arr(I).X *= Z
                    Arr(I).Y *= Z
                Next
            End If
            Return Arr
        End Get
    End Property
    ''' <summary>
    ''' PointF is a structure, so the list item has to be replaced whole; changing PointS(I).X would
    ''' only change a copy.
    ''' </summary>
    Public Overloads Sub Offset(ByVal x As Single, ByVal y As Single)
        For I As Integer = 0 To PointS.Count - 1
            Dim GX As Single = PointS(I).X + x
            Dim GY As Single = PointS(I).Y + y
            PointS(I) = New PointF(GX, GY)
        Next

    End Sub

    Public Overloads Overrides Sub Move(ByVal x As Single, ByVal y As Single)
        For I As Integer = 0 To PointS.Count - 1
            Dim GX As Single = PointS(I).X + x
            Dim GY As Single = PointS(I).Y + y
            PointS(I) = New PointF(GX, GY)
        Next
    End Sub

    ''' <summary>
    ''' DrawPolygon joins the last vertex back to the first for a closed shape. A single vertex
    ''' draws nothing.
    ''' </summary>
    Public Overloads Sub Draw2(ByVal g As Graphics, ByVal zoom As Single, ByVal newPen As Pen)
        If PointS.Count > 1 Then
            If Closed Then
                g.DrawPolygon(newPen, Me.PointArray(zoom))
            Else
                g.DrawLines(newPen, Me.PointArray(zoom))
            End If
        End If
    End Sub
    ''' <summary>
    ''' DisplayMode.显示 uses a solid pen Weight × zoom wide. DisplayMode.隐藏 draws nothing, and each
    ''' of the other three modes draws a black 3-on, 3-off dash over the colored line.
    ''' </summary>
    Public Overrides Sub Draw(ByVal g As Graphics, ByVal zoom As Single, Optional ByVal Black As Boolean = False)
        With Me
            Select Case Show
                Case DisplayMode.显示
                    Using Pn As New Pen(.PenColor, (.Weight) * zoom)
                        Draw2(g, zoom, Pn)
                    End Using
                Case DisplayMode.隐藏
                Case DisplayMode.选中
                    ' In this mode, the dash overlay is a fixed 1 unit wide whatever the zoom.
                    Dim Pn As New Pen(PenColor, Weight * zoom) : Pn.DashStyle = DashStyle.Solid
                    Draw2(g, zoom, Pn)
                    Dim BlackPen As New Pen(Color.Black, 1) : BlackPen.DashStyle = DashStyle.Custom
                    BlackPen.DashPattern = New Single() {3.0F, 3.0F}
                    Draw2(g, zoom, BlackPen)

                    Pn.Dispose()
                    BlackPen.Dispose()
                Case DisplayMode.Hide_Upper
                    Dim Pn As New Pen(PenColor, Weight * zoom) : Pn.DashStyle = DashStyle.Solid
                    Draw2(g, zoom, Pn)
                    ' In this mode and in Hide_Lower, the dash overlay is half the line weight,
                    ' scaled by zoom.
                    Dim BlackPen As New Pen(Color.Black, Weight / 2 * zoom) : BlackPen.DashStyle = DashStyle.Custom
                    BlackPen.DashPattern = New Single() {3.0F, 3.0F}
                    Draw2(g, zoom, BlackPen)

                    Pn.Dispose()
                    BlackPen.Dispose()
                Case DisplayMode.Hide_Lower
                    Dim Pn As New Pen(PenColor, Weight * zoom) : Pn.DashStyle = DashStyle.Solid
                    Draw2(g, zoom, Pn)
                    Dim BlackPen As New Pen(Color.Black, Weight / 2 * zoom) : BlackPen.DashStyle = DashStyle.Custom
                    BlackPen.DashPattern = New Single() {3.0F, 3.0F}
                    Draw2(g, zoom, BlackPen)

                    Pn.Dispose()
                    BlackPen.Dispose()
            End Select
        End With

    End Sub
#Region "Select Sub"
    ''' <summary>
    ''' Segments are tested in order and the first hit returns. The closing edge is only tried when
    ''' the shape is closed.
    ''' </summary>
    Public Overrides Function IntersectsWith(ByVal rect As System.Drawing.RectangleF) As Boolean
        IntersectsWith = False
        If Me.Show = DisplayMode.不显示 Then Exit Function
        If PointS.Count < 2 Then Exit Function
        For I As Integer = 0 To PointS.Count - 2
            Dim Ln As New J_Line(PointS(I), PointS(I + 1))
            IntersectsWith = Ln.isIntersect(rect)
            If IntersectsWith Then Exit Function
        Next
        If IntersectsWith = False And _Closed Then
            Dim Ln As New J_Line(PointS(0), PointS.Last)
            IntersectsWith = Ln.isIntersect(rect)
        End If
    End Function

    ''' <summary>
    ''' Every vertex must lie in rect, so an empty shape counts as surrounded.
    ''' </summary>
    Public Overrides Function SurroundedBy(ByVal rect As System.Drawing.RectangleF) As Boolean
        For I As Integer = 0 To PointS.Count - 1
            If rect.Contains(PointS(I)) = False Then Return False
        Next
        Return True
    End Function
    ''' <summary>
    ''' Pt is an Object, so that Nothing can mean no vertex found. A boxed PointF converts into the
    ''' nullable result.
    ''' </summary>
    Public Overrides Function FindVertexPt(ByVal pot As PointF) As System.Nullable(Of PointF)
        Dim Pt As Object = Nothing
        For I As Integer = 0 To PointS.Count - 1
            ' This takes the first vertex in list order within 100 by GetLength, not the closest
            ' one.
            If Geometry.GetLength(pot, PointS(I)) <= 100 Then
                Pt = PointS(I)
                Exit For
            End If
        Next
        If Pt Is Nothing Then Return Nothing
        FindVertexPt = Pt

    End Function
    ''' <summary>
    ''' The segment midpoint nearest to pot wins, and with the strict comparison a tie keeps the
    ''' earlier segment.
    ''' </summary>
    Public Overrides Function FindMiddlePt(ByVal pot As PointF) As System.Nullable(Of PointF)
        Dim Lin As List(Of X_Line) = Me.LineS
        Dim ls As New List(Of PointF)
        For K As Integer = 0 To Lin.Count - 1
            ls.Add(Lin(K).Middle)
        Next
        ' Reads the first midpoint unconditionally, so the shape needs at least one segment.
        Dim Pt = ls(0)
        For i As Integer = 1 To ls.Count - 1
            If Geometry.GetLength(pot, Pt) > Geometry.GetLength(pot, ls(i)) Then
                Pt = ls(i)
            End If
        Next i
        FindMiddlePt = Pt
    End Function

    ''' <summary>
    ''' Returns the first vertex inside box, boxed, or Nothing when none lies inside.
    ''' </summary>
    Public Overrides Function FindPoint(ByVal box As System.Drawing.RectangleF) As Object
        Dim Pt As Object = Nothing
        For I As Integer = 0 To PointS.Count - 1
            If box.Contains(PointS(I)) = True Then
                Pt = PointS(I)
                Exit For
            End If
        Next
        Return Pt
    End Function
    ''' <summary>
    ''' Every segment pair is compared, including the closing edges of closed shapes, and the first
    ''' pair whose isIntersect is positive returns True.
    ''' </summary>
    Public Function isIntersect(ByVal ls As J_LineS) As Boolean
        isIntersect = False
        If ls IsNot Nothing Then
            For Each ln1 As X_Line In LineS
                For Each ln2 As X_Line In ls.LineS
                    If ln1.isIntersect(ln2) > 0 Then Return True
                Next
                If isIntersect Then Exit Function
            Next
        End If
    End Function
    ''' <summary>
    ''' Casts a horizontal line through pt and gathers the X values where it meets non-horizontal
    ''' segments, keeping only points that the segment's isAbove accepts.
    ''' </summary>
    Public Function isIntersect(ByVal pt As PointF) As Boolean
        Dim Ln As New X_Line(pt.X, pt.Y, pt.X + 10, pt.Y)

        Dim lss As New List(Of Single)()
        For i As Integer = 0 To LineS.Count - 1
            If LineS(i).Y1 <> LineS(i).Y2 Then
                Dim PtA As PointF = LineS(i).IntersectPt(Ln)
                If LineS(i).isAbove(PtA) Then lss.Add(PtA.X)
            End If
        Next i

        ' Distinct makes a crossing at a shared vertex count once.
        Dim bb = From x In lss.Distinct() Order By x

        Dim c1 = bb.Sum(Function(u) If(u <= pt.X, 1, 0))
        Dim c2 = bb.Sum(Function(u) If(u >= pt.X, 1, 0))
        ' Counts crossings on each side of pt. For the closed square (0,0), (10,0), (10,10),
        ' (0,10) with pt (5,5), if isAbove accepts both crossings, they are X = 0 and X = 10, so
        ' c1 = 1 and c2 = 1 and the result is True. For pt (15,5), both crossings lie left of it,
        ' c2 = 0 is even and the result is False.
        If c1 = 1 And c2 = 1 Then
            Return True
        ElseIf c1 Mod 2 = 0 Or c2 Mod 2 = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns the Geometry.IntersectPt of the first segment, in LineS order, that
    ''' Geometry.isIntersect reports as crossing lin, or Nothing if none does.
    ''' </summary>
    Public Function LineIntersect(ByVal lin As X_Line) As Object
        Dim res = Nothing
        Dim ls As List(Of X_Line) = LineS
        For Each L In ls
            If Geometry.isIntersect(L, lin) <> 0 Then
                res = Geometry.IntersectPt(L, lin)
                Exit For
            End If
        Next

        Return res
    End Function
    ''' <summary>
    ''' Segments whose K equals lin's K are skipped. The computed intersection is kept only when
    ''' Geometry.Contains places it on L.
    ''' </summary>
    Public Function LineIntersect2(ByVal lin As X_Line) As Object
        Dim res = Nothing
        Dim ls As List(Of X_Line) = LineS
        For Each L In ls
            If L.K <> lin.K Then
                Dim pt As PointF = Geometry.IntersectPt(L, lin)
                If Geometry.Contains(L, pt) Then res = pt : Exit For
            End If
        Next

        Return res
    End Function

#End Region

    Public Function Lisp(nx As Single, ny As Single, Optional ByVal Lay As String = "") As String
        If PointS.Count < 2 Then Return ""
        ' When a layer is given, it becomes an extra trailing argument fragment; otherwise the
        ' last slot stays empty.
        If Lay <> "" Then Lay = "0 ""_laytrans"" """ & Lay & """ """""
        Dim S As String = "(command ""_pline"" {0} ""_c"" {1} {2} ""_c"" {3})"
        Dim SPt As String = "{0},{1} "

        Dim color As String = Sharedsub.LispColor(PenColor)
        ' A closed shape repeats its first point, so a closed triangle writes four points and
        ' passes 4.
        Dim linN = PointS.Count + If(_Closed, 1, 0)
        Dim Pts As String = ""
        For Each Pt As PointF In PointS
            Pts &= String.Format(CultureInfo.InvariantCulture, SPt, Pt.X + nx, Pt.Y + ny)
        Next

        If _Closed Then
            Pts &= String.Format(CultureInfo.InvariantCulture, SPt, PointS(0).X + nx, PointS(0).Y + ny)
        End If
        S = String.Format(S, color, linN, Pts, Lay)
        Lisp = S
    End Function
    Public Function Hatch_Lisp(nx As Single, ny As Single) As String
        ' Builds a polyline from the shifted points and stores the newly created entity in
        ' Hat_Pts.
        Dim S As String = "(progn (command ""_pline"" {0} ""_c"") (setq Hat_Pts (entlast)))"
        Dim gs As String = ""
        For Each Pt As PointF In PointS
            ' Coordinates are shifted by nx, ny and joined with invariant-culture number formatting.
            gs &= String.Format(CultureInfo.InvariantCulture, "{0},{1} ", Pt.X + nx, Pt.Y + ny)
        Next
        S = S.Replace("{0}", gs)
        S = S.Replace("{1}", PointS.Count)
        S = S.Replace( _
        "(progn (setq Hat_Pts (entlast))", "(progn (setq Hat_Pts (entlast)) (command ""_pedit"" Hat_Pts ""C"" ""Y""" & PointS(0).X + nx & "," & PointS(0).Y + ny & " ")
        Hatch_Lisp = S
    End Function
End Class

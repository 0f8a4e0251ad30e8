Imports System.Drawing

Public Class CADopen
    ''' <summary>
    ''' Shared handles set by 连接CAD and read by every drawing, prompt and command method below, so
    ''' 连接CAD must succeed before any of them is called.
    ''' </summary>
    Public Shared AcadApp, AcadDet As Object
    Public Declare Function SetForegroundWindow Lib "user32.dll" (ByVal hwnd As Integer) As Long

    ''' <summary>
    ''' 由缩写转符号方法
    ''' </summary>
    ''' <param name="text">缩写字符</param>
    ''' <returns>返回特殊符号</returns>
    ''' <remarks>(&,%)</remarks>
    Public Shared Function 转符(ByVal text As String) As String
        Dim Pattern As String
        Pattern = text
        Pattern = Pattern.Replace("<", "<")
        Pattern = Pattern.Replace("&", "&")
        Pattern = Pattern.Replace("{", "{")
        Pattern = Pattern.Replace("}", "}")
        Return Pattern
    End Function

    ''' <summary>
    ''' 转符2
    ''' </summary>
    ''' <param name="text">返回缩写</param>
    ''' <returns></returns>
    ''' <remarks>(&,%)</remarks>
    Public Shared Function 转符2(ByVal text As String) As String
        Dim Pattern As String
        Pattern = text
        ' Converts characters into AutoCAD text codes: "&" becomes a space, the degree sign
        ' becomes the %%d control code, and "≤" and "÷" become {\U+xxxx} Unicode escapes.
        Pattern = Pattern.Replace("&", " ")
        Pattern = Pattern.Replace("°", "%%d")
        Pattern = Pattern.Replace("≤", "{\U+2264}")
        Pattern = Pattern.Replace("÷", "{\U+00F7}")
        Return Pattern
    End Function

    ''' <summary>
    ''' 连接CAD
    ''' </summary>
    ''' <returns></returns>
    Public Shared Function 连接CAD() As Boolean
        Try
            ' GetObject with no path attaches to an already running AutoCAD instance and fails if
            ' none is running, which sends control to the Catch below.
            AcadApp = GetObject(, "AutoCAD.Application")
            AcadDet = AcadApp.ActiveDocument
            AcadApp.WindowState = 3
            ' Brings the AutoCAD window to the front so that later prompts are visible to the
            ' user.
            SetForegroundWindow(AcadApp.HWND)
            Return True
        Catch ex As Exception
            MsgBox("还没有打开CAD软件", MsgBoxStyle.OkOnly, "提示")
            Return False
        End Try
    End Function


    '最小化CAD
    Public Shared Sub MinCAD()
        Try
            ' Any failure, such as no connection having been made, is silently ignored.
            AcadApp.WindowState = 2
        Catch ex As Exception

        End Try
    End Sub

    '文本命令
    Public Shared Function AcadDrawText(ByVal txt As String, ByVal Xf As Single, ByVal Yf As Single, ByVal h As Double, Optional ByVal c As Integer = 0, Optional ByVal V As Integer = 1) 'as pline
        Dim pointf(2) As Double
        ' AddText needs the insertion point as a three-element array, so Z is fixed at 0.
        pointf(0) = Xf : pointf(1) = Yf : pointf(2) = 0
        Dim txtxs
        txtxs = AcadDet.ModelSpace.AddText(txt, pointf, h)
        '文本颜色
        txtxs.color = c
        ' V = 0 or less keeps the text's default width; V = 2, for example, doubles the width and
        ' also clears any slant.
        If V > 0 Then
            '文本宽度
            txtxs.ScaleFactor = V
            txtxs.ObliqueAngle = 0
        End If
        Return txtxs
    End Function

    '选择序号点
    Public Shared Function GetPoint(ByVal txt As String)
        Try
            ' Any failure, such as a cancelled pick, returns Nothing, so callers must check the
            ' result for Nothing.
            Return AcadDet.Utility.GetPoint(, txt)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    '选择点
    Public Shared Function GetPoint(ByVal SP As Object, ByVal txt As String)
        Try
            ' SP is passed as the base point, from which AutoCAD draws a rubber-band line to the
            ' cursor.
            Return AcadDet.Utility.GetPoint(SP, txt)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Shared Function GetEntity(Optional ByVal Prompt As String = "选择对象")
        Dim YS As Object = Nothing
        Dim yzs As String
        yzs = "_SELECTSIMILAR" & vbCr & Prompt & vbCr
        AcadDet.SendCommand(yzs + vbCr)
        Dim t As Boolean = True
        ' The loop repeats while EvaluateExpression throws and stops after the first evaluation
        ' that succeeds; an empty result leaves YS as Nothing.
        While t
            Try
                Dim enx As String
                enx = AcadDet.EvaluateExpression("(car (entsel))")
                t = False
                If enx <> "" Then
                    YS = AcadDet.HandleToObject(enx)
                End If
            Catch ex As Exception
            End Try
        End While
        Return YS
    End Function

    '发送命令
    Public Shared Sub Command(ByVal Coom As String)
        ' The string is sent as is, so the caller must include any terminating space or vbCr.
        AcadDet.SendCommand(Coom)
    End Sub

    '根据公式设置颜色
    Public Shared Sub 找颜色(ByRef C, ByRef B)
        Dim aa As Object = C.Color
        Dim t = System.Drawing.Color.FromArgb(aa.Red, aa.Green, aa.Blue)
        Dim newcolor
        ' A colour of (0,0,0) is replaced by the TrueColor of the entity's layer; any other
        ' colour, such as (255,0,0), is copied to B unchanged.
        If aa.Red + aa.Green + aa.Blue = 0 Then
            newcolor = AcadDet.Layers.Item(C.Layer)
            newcolor = newcolor.TrueColor
            t = System.Drawing.Color.FromArgb(newcolor.Red, newcolor.Green, newcolor.Blue)
        End If
        B.Color = t
    End Sub

End Class

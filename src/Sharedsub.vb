''' <summary>
''' Colour and text helpers shared by the shapes' XML and Lisp exports.
''' </summary>
Public Class Sharedsub
    Public Shared Function ToHtml(ByVal c As Color) As String
        Return ColorTranslator.ToHtml(c)
    End Function
    Public Shared Function FromHtml(ByVal s As String) As Color
        Return ColorTranslator.FromHtml(s)
    End Function
    '文本转为XML属性值
    Public Shared Function XmlRep(ByVal s As String) As String
        Return System.Security.SecurityElement.Escape(s)
    End Function
    '设置当前颜色的lisp语句
    Public Shared Function LispColor(ByVal c As Color) As String
        Return String.Format("(setvar ""CECOLOR"" ""RGB:{0},{1},{2}"")", c.R, c.G, c.B)
    End Function
End Class

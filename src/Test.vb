''' <summary>
''' Item for list controls: txtShow is what gets displayed, and the other two fields travel with it.
''' </summary>
Public Class Test
    Public txtShow As String
    Public DevbuzzID As Integer
    Public TestName As String

    Public Sub New(ByVal pText As String, ByVal pDevbuzzID As Integer, ByVal pTestName As String)
        txtShow = pText
        DevbuzzID = pDevbuzzID
        TestName = pTestName
    End Sub

    '   Heredamos el método "ToString" y lo sobreescribimos con el texto de mostrar
    Public Overrides Function ToString() As String
        Return txtShow
    End Function
End Class

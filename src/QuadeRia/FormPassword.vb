''' <summary>
''' Asks for the developer password (FormStart, double-click on the splash).
''' </summary>
Public Class FormPassword

End Class

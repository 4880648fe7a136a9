' A form whose constructor only builds its designer-defined controls.
Imports System.Windows

Public Class FormTestCOM

	Public Sub New()
		MyBase.New()

		InitializeComponent()
	End Sub

End Class

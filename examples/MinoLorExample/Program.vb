''' <summary>
''' Does the Access front end's part: creates MinoLor's COM classes by ProgId and calls them.
''' Arguments: licence key, front end file, local settings file.
''' </summary>
Module Program
    ''' <summary>
    ''' Runs the licence checks first, then embeds the two MinoLor controls in one window, so any
    ''' failure stops everything after it.
    ''' </summary>
    Sub Main(args As String())
        ' Exactly three arguments are required; any other count prints the usage line and exits
        ' without creating objects.
        If args.Length <> 3 Then
            Console.WriteLine("Usage: MinoLorExample <licence key> <front end file> <local settings file>")
            Return
        End If
        Dim key = args(0), frontend = args(1), local = args(2)
        Try
            ' CreateObject needs the ProgId registered, and the calls below are late-bound, so a
            ' missing class or member only fails at runtime and lands in the Catch.
            Dim licence = CreateObject("MinoLor.Licence")
            Dim message As String = ""
            Console.WriteLine("Serial number: " & licence.GetQuararexSerialNumber())
            Console.WriteLine("Key " & key & " valid: " & licence.IsValidQuararexKey(key, message) & " " & message)
            Console.WriteLine("Edition: " & licence.GetQuararexEditionText(key))
            Console.WriteLine("Modules: " & licence.GetValidModulesText(key))
            Console.WriteLine("Stored key: " & licence.GetQuararexKey(frontend, local))

            Dim utils = CreateObject("MinoLor.Utils")
            Console.WriteLine("MinoLor " & utils.GetAssemblyVersion() & " at " & utils.GetAssemblyPath())

            Dim link = CreateObject("MinoLor.LinkBackendDatabase")
            link.FrontendDatabase = frontend
            link.LocalDatabase = local
            link.PerformRelink = True
            Dim licenceKey = CreateObject("MinoLor.FormLicenceKey")
            licenceKey.FrontendDb = frontend
            licenceKey.LocalDb = local
            licenceKey.SerialNumber = licence.GetQuararexSerialNumber()
            licenceKey.LicenceKey = licence.GetQuararexKey(frontend, local)

            Dim form As New Form With {.Text = "MinoLor", .Width = 1100, .Height = 640}
            Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
            ' Both COM objects must be Windows Forms controls; otherwise this cast throws and the
            ' window is never shown.
            panel.Controls.Add(CType(link, Control))
            panel.Controls.Add(CType(licenceKey, Control))
            form.Controls.Add(panel)
            ' Blocks until the form is closed.
            Application.Run(form)
        Catch ex As Exception
            Console.WriteLine("Error: " & ex.Message)
        End Try
    End Sub
End Module

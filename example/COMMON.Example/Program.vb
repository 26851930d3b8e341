''' <summary>
''' The library's caller, kept short: COMMON.Example &lt;form&gt; [submission] [value].
''' </summary>
Module Program

    ''' <summary>
    ''' Windows Forms dialogs need a single-threaded apartment on the UI thread.
    ''' </summary>
    <STAThread>
    Sub Main(args As String())
        Application.EnableVisualStyles()
        ' The optional third argument is left empty when absent; only some of the form cases below
        ' use it.
        Dim value As String = If(args.Length > 2, args(2), "")
        ' The submission and mode are set before the form is created below, so the form already
        ' finds them in classDESApp.
        classDESApp.submission = New ExampleSubmission
        If args.Length > 1 Then
            classDESApp.submission.Load(args(1))
            classDESApp.mode = classDESApp.UserMode.Update
        Else
            classDESApp.mode = classDESApp.UserMode.Add
        End If

        ' Finds COMMON.<first argument> in the library's assembly, ignoring case and throwing if
        ' absent. For example, "frmtransmittal" finds COMMON.frmTransmittal. With no arguments at
        ' all, args(0) throws.
        Dim form As Object = Activator.CreateInstance(GetType(classDESApp).Assembly.GetType("COMMON." & args(0), True, True))
        ' Matches on the real type name, so the case typed on the command line does not matter
        ' here.
        Select Case form.GetType().Name
            Case "frmTransmittal"
                Dim menu As New MenuStrip
                menu.Items.Add("&File")
                ' frmTransmittal runs as an MDI child of a window that has a main menu strip, and
                ' Application.Run keeps that window alive.
                Dim main As New Form With {.IsMdiContainer = True, .Text = "COMMON Example", .Size = New Size(900, 700), .MainMenuStrip = menu}
                main.Controls.Add(menu)
                form.MdiParent = main
                AddHandler main.Shown, Sub() form.Show()
                Application.Run(main)
                Return
            Case "frmSubmissionManager"
                Dim owner As New Form With {.Text = "COMMON Example"}
                owner.Show()
                Console.WriteLine(form.ShowDialog(owner))
                Return
            Case "frmConfigOptions"
                form.Text = "HMDA Configuration Options"
            Case "frmAutobackWorking"
                ' This form needs the second argument, the submission name.
                form.selectFile = args(1)
            Case "frmEncryptInProc"
                form.SetsFilePath = value
                form.DES = "HMDA"
            Case "frmEncryptionComplete"
                form.setsNewFileName = value
                form.DES = "HMDA"
            Case "frmWebServiceComplete"
                form.sResult = value
                form.DES = "HMDA"
            Case "frmProbLocation"
                ' The value looks like "County,02,10100": a location type parsed
                ' case-insensitively, then a state and an MSA. All three parts are required.
                Dim parts As String() = value.Split(","c)
                classCensusData.locType = [Enum].Parse(GetType(classCensusData.locationType), parts(0), True)
                form.State = parts(1)
                form.MSA = parts(2)
            Case "frmEditError"
                ' The created frmEditError is dropped for the example subclass, which fills its
                ' grid from the loaded transmittal.
                form = New ExampleEditError With {.TS = classDESApp.submission.Transmittal}
            Case "frmReportViewer"
                form.rpt = New rptOnlineError
        End Select
        Console.WriteLine(form.ShowDialog())
        If TypeOf form Is frmProbLocation AndAlso form.DialogResult = DialogResult.OK Then Console.WriteLine(form.lstLocation.SelectedItem)
    End Sub

End Module

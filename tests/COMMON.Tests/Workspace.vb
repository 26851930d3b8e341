<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Each test runs in a fresh working folder holding data/template.sdf, census/census16.sdf and an
''' Autoback folder, as the program's own folder does, and answers the message boxes it raises.
''' </summary>
Public MustInherit Class Workspace
    Implements IDisposable

    Private ReadOnly home As String = Environment.CurrentDirectory
    Protected ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "common-" & Guid.NewGuid().ToString("N"))
    ''' <summary>"caption: text" of each message box, and the caption of each dialog, that Answer closed.</summary>
    Protected ReadOnly Shown As New List(Of String)

    ''' <summary>An exception that a form's event handler raised, which WinForms would show in a dialog.</summary>
    Private handlerFailure As Exception

    Protected Sub New()
        AddHandler Application.ThreadException, AddressOf Record
        Dim bin As String = AppDomain.CurrentDomain.BaseDirectory
        For Each f As String In {"data/template.sdf", "census/census16.sdf"}
            Directory.CreateDirectory(Path.Combine(Folder, Path.GetDirectoryName(f)))
            File.Copy(Path.Combine(bin, f), Path.Combine(Folder, f))
        Next
        Directory.CreateDirectory(Path.Combine(Folder, "Autoback"))
        Environment.CurrentDirectory = Folder
        classDESApp.strAutobackDir = Path.Combine(Folder, "Autoback") & Path.DirectorySeparatorChar
    End Sub

    ''' <summary>Stores a transmittal as a new submission through the caller's ExampleSubmission.</summary>
    Protected Function NewSubmission(rid As String, agency As String, year As String, Optional name As String = "First Bank") As ExampleSubmission
        Dim TS As New classTransmittal With {.RID = rid, .agencyCode = agency, .year = year, .institutionName = name,
            .taxID = "12-3456789", .contactName = "Pat Doe", .contactPhone = "555-555-0100", .contactFax = "", .contactEmail = "pat@bank.example", .status = classTransmittal.TSStatus.Incomplete}
        Assert.True(classSubmission.CreateSubmissionFile(TS))
        Dim s As New ExampleSubmission
        Assert.True(s.AddTransmittal(TS))
        classDESApp.submission = s
        Return s
    End Function

    ''' <summary>Opens the transmittal sheet in main, as an MDI child of a main window with a menu.</summary>
    Protected Shared Function OpenSheet(main As Form) As frmTransmittal
        Dim menu As New MenuStrip
        main.IsMdiContainer = True
        main.MainMenuStrip = menu
        main.Controls.Add(menu)
        Dim sheet As New frmTransmittal With {.MdiParent = main}
        main.Show()
        sheet.Show()
        WaitFor(Function() Not menu.Visible)
        Return sheet
    End Function

    ''' <summary>Runs SQL on a submission file, for setting up and reading loan rows.</summary>
    Protected Shared Function Sql(file As String, text As String) As Object
        Dim conn As New SqlCeConnection("Data Source=" & file & ";")
        conn.Open()
        Try
            Dim cmd As SqlCeCommand = conn.CreateCommand()
            cmd.CommandText = text
            Return cmd.ExecuteScalar()
        Finally
            conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs action while a WinForms timer answers each message box (and each modal form named in
    ''' dialogs) with the next of answers, OK once they run out.
    ''' </summary>
    Protected Sub Answer(action As Action, answers As DialogResult(), ParamArray dialogs As String())
        Dim queue As New Queue(Of DialogResult)(answers)
        Dim timer As New Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                    If f.Visible AndAlso (f.GetType().Name = "MessageBoxForm" OrElse dialogs.Contains(f.GetType().Name)) Then
                        Dim text = f.GetType().GetField("msgbox_text", BindingFlags.Instance Or BindingFlags.NonPublic)
                        Shown.Add(f.Text & If(text Is Nothing, "", ": " & text.GetValue(f)))
                        f.DialogResult = If(queue.Count > 0, queue.Dequeue(), DialogResult.OK)
                    End If
                Next
            End Sub
        timer.Start()
        Try
            action()
        Finally
            timer.Stop()
            timer.Dispose()
        End Try
    End Sub

    ''' <summary>A form's control, tool strip item or component, by its designer name.</summary>
    Protected Shared Function Find(form As Object, name As String) As Object
        Return form.GetType().GetProperty(name, BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic).GetValue(form)
    End Function

    ''' <summary>Clicks a button, radio button, check box or tool strip item as a user does.</summary>
    Protected Shared Sub Click(form As Object, name As String)
        Dim c As Object = Find(form, name)
        If TypeOf c Is CheckBox Then
            GetType(CheckBox).GetMethod("OnClick", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(c, {EventArgs.Empty})
        Else
            c.PerformClick()
        End If
    End Sub

    ''' <summary>
    ''' Shows form as a modal dialog and runs steps once it is shown; a failure in steps closes the
    ''' dialog and is thrown again here.
    ''' </summary>
    Protected Shared Sub WhileShown(form As Form, owner As Form, steps As Action)
        Dim failure As Exception = Nothing
        AddHandler form.Shown,
            Sub()
                Try
                    steps()
                Catch ex As Exception
                    failure = ex
                    form.Close()
                End Try
            End Sub
        form.ShowDialog(owner)
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>Pumps the message loop until done is True or five seconds pass.</summary>
    Protected Shared Sub WaitFor(done As Func(Of Boolean))
        Dim limit As Date = Date.Now.AddSeconds(5)
        While Not done() AndAlso Date.Now < limit
            Application.DoEvents()
            Threading.Thread.Sleep(20)
        End While
    End Sub

    Private Sub Record(sender As Object, e As Threading.ThreadExceptionEventArgs)
        handlerFailure = e.Exception
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        RemoveHandler Application.ThreadException, AddressOf Record
        For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
            f.Dispose()
        Next
        Environment.CurrentDirectory = home
        Directory.Delete(Folder, True)
        If handlerFailure IsNot Nothing Then Throw New Exception("A form's event handler failed.", handlerFailure)
    End Sub
End Class

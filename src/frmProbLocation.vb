''' <summary>
''' Shows a pick list of MSA/MD, state or county codes, chosen by the shared classCensusData.locType
''' and filtered by the State and MSA properties, which must be set before the form loads. The load
''' handler fills lstLocation from the census lookups and preselects the first entry. An empty
''' result or any exception sets DialogResult to Abort. Select, double-click and Cancel close the
''' form with OK or Cancel.
''' </summary>
Public Class frmProbLocation

    Private _state As String
    Private _msa As String
    Private census As New classCensusData

    Public Property MSA() As String
        Get
            Return _msa
        End Get
        Set(ByVal value As String)
            _msa = value
            ' "NA" in any letter case is stored as "00000", which the load handler treats as no
            ' MSA filter.
            If _msa.ToUpper = "NA" Then
                _msa = "00000"
            End If
        End Set
    End Property

    Public Property State() As String
        Get
            Return _state
        End Get
        Set(ByVal value As String)
            _state = value
            ' "NA" in any letter case is stored as "00", which the load handler treats as no state
            ' filter.
            If _state.ToUpper = "NA" Then
                _state = "00"
            End If
        End Set
    End Property

    Private Sub frmProbLocation_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' If no branch below runs, this list stays empty and the form ends with Abort.
        Dim locations As New List(Of String)

        Try
            Select Case classCensusData.locType
                Case classCensusData.locationType.MSA
                    Me.Text = "MSA/MD Code Choice List"
                    ' And evaluates both sides; a State that was never set is Nothing, so Length
                    ' throws and the catch below returns Abort.
                    If State.Length > 0 And State <> "00" Then
                        lblSelectedLoc.Text = "MSA/MDs in State '" & State & "'"
                        locations = census.GetMSAByState(State)
                    Else
                        lblSelectedLoc.Text = "All MSA/MDs"
                        locations = census.GetAllMSAs()
                    End If

                Case classCensusData.locationType.State
                    Me.Text = "State Code Choice List"
                    If MSA.Length > 0 And MSA <> "00000" Then
                        lblSelectedLoc.Text = "States in MSA/MD '" & MSA & "'"
                        locations = census.GetStateByMSA(MSA)
                    Else
                        lblSelectedLoc.Text = "All States"
                        locations = census.GetAllStates
                    End If

                Case classCensusData.locationType.County
                    ' State "00" (NA) is no state filter, as in the MSA list.
                    If State.Length > 0 And State <> "00" Then
                        lblSelectedLoc.Text = "Counties in State '" & State & "'"
                    Else
                        If Not MSA = "" Then
                            lblSelectedLoc.Text = "Counties in MSA/MD '" & MSA & "'"
                        Else
                            lblSelectedLoc.Text = "All States"
                        End If
                    End If
                    Me.Text = "County Code Choice List"
                    ' When both filters are set, counties in both are listed. If none match, the
                    ' list falls back to the whole state and the label is reset to name only the
                    ' state.
                    If State.Length > 0 And State <> "00" And MSA.Length > 0 And MSA <> "00000" Then
                        lblSelectedLoc.Text = lblSelectedLoc.Text & " and MSA/MD '" & MSA & "'"
                        locations = census.GetCountiesByStateMSA(State, MSA)
                        If locations.Count = 0 Then
                            lblSelectedLoc.Text = "Counties in State '" & State & "'"
                            locations = census.GetCountiesByState(State)
                        End If
                    ElseIf (State.Length = 0 Or State = "00") And MSA.Length > 0 And MSA <> "00000" Then
                        locations = census.GetCountiesByMSA(MSA)
                    Else
                        ' Reached with a state and no MSA, or with neither filter, in which case
                        ' "" or "00" is passed to the lookup.
                        locations = census.GetCountiesByState(State)
                    End If
            End Select

            If locations.Count > 0 Then
                For i As Integer = 0 To locations.Count - 1
                    lstLocation.Items.Add(locations.Item(i))
                Next
                ' Preselecting the first entry means Select always closes with an item chosen.
                lstLocation.SelectedIndex = 0
            Else
                ' Setting DialogResult on a modally shown form closes it, so an empty list never
                ' reaches the user.
                Me.DialogResult = Windows.Forms.DialogResult.Abort
            End If

        Catch ex As Exception
            Me.DialogResult = Windows.Forms.DialogResult.Abort
        End Try
    End Sub

    Private Sub btnSelect_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSelect.Click
        Me.DialogResult = Windows.Forms.DialogResult.OK
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub lstLocation_DoubleClick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles lstLocation.DoubleClick
        ' A double-click that selects nothing leaves the form open.
        If lstLocation.SelectedItem IsNot Nothing Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

End Class

' Looks up place names and income labels in a SQL Server Compact census database, and builds
' formatted pick-list strings of states, MSAs and counties. Each query method opens its own
' connection and closes it in Finally, so no connection is shared between calls. All of them
' except TestAccess use the file named by classDESApp.submission.CensusFilename and check that it
' exists before querying. Errors are logged through classSubmission.LogError and turned into a
' return value instead of being thrown. The single-value lookups are Shared, while the list
' builders are instance methods and need a classCensusData object.
Imports System.Data.SqlServerCe

Public Class classCensusData
    ''' <summary>
    ''' Kinds of location a caller can pick; the values are fixed at 0, 1 and 2, so any code that
    ''' stores or compares them as integers depends on this numbering.
    ''' </summary>
    Public Enum locationType
        MSA = 0
        State = 1
        County = 2

    End Enum

    ''' <summary>
    ''' Shared, so one value is held for the whole application rather than one per object.
    ''' </summary>
    Public Shared locType As locationType
    ''' <summary>
    ''' Returns True only if a database can be opened and one query on the State table runs without
    ''' error. The result of that query is ignored.
    ''' </summary>
    Public Shared Function TestAccess() As Boolean
        Dim dbfilepath As String
        Dim cns As SqlCeConnection = Nothing
        Dim cd As SqlCeCommand
        Try
            ' Takes the first file in a "census" folder under the current directory, not
            ' CensusFilename. A missing folder throws, and an empty folder throws on index 0; both
            ' are caught, so TestAccess returns False.
            dbfilepath = System.IO.Directory.GetFiles("census")(0)
            cns = New SqlCeConnection("Data Source=" & dbfilepath & "; Max Database Size = 4000;")
            cd = cns.CreateCommand()
            cd.CommandText = "Select Name from State Where State_Code = 01"
            cns.Open()
            cd.ExecuteScalar()
            Return True
        Catch ex As Exception
            classSubmission.LogError("TestAccess in classCensusData failed - " & ex.Message)
            Return False
        Finally
            ' cns is still Nothing if GetFiles threw before the connection was built, which is why
            ' it is checked before Close.
            If cns IsNot Nothing Then cns.Close()
        End Try
    End Function
    ''' <summary>
    ''' Return contract shared by the Shared name lookups below: "" if the database file is missing
    ''' or no row matches, and Nothing if the query throws. Callers that test only for "" will not
    ''' catch a failure.
    ''' </summary>
    Public Shared Function GetMSAName(ByVal MSA As String) As String
        Dim msaname As String = ""
        ' Building the connection does not open it, so doing this before the file check is
        ' harmless. Closing a connection that was never opened in Finally does nothing.
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand

        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cd = cns.CreateCommand()
                ' "NA" marks a location with no MSA. Its name comes from the StateCountyMSANames
                ' row with code 00000, because the MSA table is queried only for real codes.
                If MSA = "NA" Then
                    cd.CommandText = "Select MSAName from StateCountyMSANames where MSA_Code = 00000"
                Else
                    cd.CommandText = "Select Name from MSA Where MSA_Code = ?"
                    cd.Parameters.AddWithValue("msa", MSA)
                End If
                cns.Open()
                ' ExecuteScalar returns the first column of the first row, or Nothing when no row
                ' matches. The check below turns Nothing into "".
                msaname = cd.ExecuteScalar()
                If msaname Is Nothing Then
                    msaname = ""
                End If
            Else
                Return msaname
            End If
        Catch ex As Exception
            classSubmission.LogError(" GetMSAName in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            cns.Close()
        End Try
        Return msaname
    End Function

    ''' <summary>
    ''' Same pattern as GetMSAName, against the State table. For example, "06" returns that state's
    ''' Name, an unknown code returns "", and a query error returns Nothing.
    ''' </summary>
    Public Shared Function GetStateName(ByVal state As String) As String
        Dim stname As String = ""
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand

        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cd = cns.CreateCommand()
                cd.CommandText = "Select Name from State Where State_Code = ?"
                cd.Parameters.AddWithValue("state", state)
                cns.Open()
                stname = cd.ExecuteScalar()
                If stname Is Nothing Then
                    stname = ""
                End If
            Else
                Return stname
            End If
        Catch ex As Exception
            classSubmission.LogError(" GetStateName in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            cns.Close()
        End Try
        Return stname
    End Function

    ''' <summary>
    ''' County codes repeat across states, so both codes are needed to pick out one county.
    ''' </summary>
    Public Shared Function GetCountyName(ByVal state As String, ByVal county As String) As String
        Dim ctname As String = ""
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cd = cns.CreateCommand()
                cd.CommandText = "Select Name from County Where County_Code = ? and State_Code = ?"
                ' The parameters fill the ? placeholders in the order they are added, so this
                ' order must stay county, then state, to match the WHERE clause.
                cd.Parameters.AddWithValue("county", county)
                cd.Parameters.AddWithValue("state", state)
                cns.Open()
                ctname = cd.ExecuteScalar()
                If ctname Is Nothing Then
                    ctname = ""
                End If
            Else
                Return ctname
            End If
        Catch ex As Exception
            classSubmission.LogError(" GetCountyName in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            cns.Close()
        End Try
        Return ctname
    End Function

    ''' <summary>
    ''' Like GetCountyName, but it finds the county through its MSA in StateCountyMSANames and reads
    ''' CountyName instead of Name.
    ''' </summary>
    Public Shared Function GetCountyNameByMSA(ByVal msa As String, ByVal county As String) As String
        Dim ctname As String = ""
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cd = cns.CreateCommand()
                cd.CommandText = "Select CountyName from StateCountyMSANames Where County_Code = ? and MSA_Code = ?"
                cd.Parameters.AddWithValue("county", county)
                cd.Parameters.AddWithValue("msa", msa)
                cns.Open()
                ctname = cd.ExecuteScalar()
                If ctname Is Nothing Then
                    ctname = ""
                End If
            Else
                Return ctname
            End If
        Catch ex As Exception
            classSubmission.LogError(" GetCountyNameByMSA in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            cns.Close()
        End Try
        Return ctname
    End Function

    ''' <summary>
    ''' Returns "CountyName;MSA_Code;MSAName" for the county, for example "Adams;00123;Some Area",
    ''' or "" if no row matches. Unlike the other Shared lookups, it also returns "" on an
    ''' exception, so an error cannot be told apart from a missing row.
    ''' </summary>
    Public Shared Function GetCountyandMSA(ByVal state As String, ByVal county As String) As String
        Dim countyandmsa As String = ""
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cd = cns.CreateCommand()
                cd.CommandText = "Select County_Code, CountyName, MSA_Code, MSAName from StateCountyMSANames Where County_Code = ? and State_Code = ?"
                cd.Parameters.AddWithValue("county", county)
                cd.Parameters.AddWithValue("state", state)
                cns.Open()
                ' CloseConnection ties the connection to the reader. The reader is never closed
                ' here, so the connection is shut by the Close call in Finally.
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                ' If a county lies in several MSAs, each row overwrites the previous one and only
                ' the last row read is returned.
                While dr.Read()
                    countyandmsa = dr("CountyName") + ";" + dr("MSA_Code") + ";" + dr("MSAName")
                End While
                If countyandmsa Is Nothing Then
                    countyandmsa = ""
                End If
            Else
                Return countyandmsa
            End If
        Catch ex As Exception
            classSubmission.LogError(" GetCountyandMSA in classCensusData failed - " & ex.Message)
            Return ""
        Finally
            cns.Close()
        End Try
        Return countyandmsa
    End Function

    ''' <summary>
    ''' Turns the Income_Code of one census tract into a readable income label. The result is "" if
    ''' the file is missing, Nothing if the query throws, and otherwise the label chosen by the
    ''' Select Case below.
    ''' </summary>
    Public Shared Function GetTractName(ByVal msa As String, ByVal state As String, ByVal county As String, ByVal tract As String) As String
        Dim tractname As String = ""
        Dim censusdata As String = ""
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                ' Census rows store the no-MSA case as "00000", so the "NA" used elsewhere is
                ' translated before binding. Because msa is ByVal, the caller's value is
                ' unchanged.
                If msa = "NA" Then
                    msa = "00000"
                End If
                cd = cns.CreateCommand()
                cd.CommandText = "Select Income_Code from Census Where County_Code = ? and State_Code = ? and MSA_Code = ? and Tract_Code = ?"
                cd.Parameters.AddWithValue("county", county)
                cd.Parameters.AddWithValue("state", state)
                cd.Parameters.AddWithValue("msa", msa)
                cd.Parameters.AddWithValue("tract", tract)
                cns.Open()
                ' Only the first matching row's Income_Code is used.
                censusdata = cd.ExecuteScalar()
            Else
                Return tractname
            End If

        Catch ex As Exception
            classSubmission.LogError(" GetTractName in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            cns.Close()
        End Try
        ' This runs after Finally, so the connection is already closed. The string result is
        ' compared with each case value as text, so no row (Nothing) matches no case. Codes other
        ' than 0 to 4 and 9 give an empty label.
        Select Case censusdata
            Case 0
                tractname = "Income Not Available"
            Case 1
                tractname = "Low Income"
            Case 2
                tractname = "Moderate Income"
            Case 3
                tractname = "Middle Income"
            Case 4
                tractname = "Upper Income"
            Case 9
                tractname = "TRACT OK/NO INC. INFO AVAIL."
            Case Else
                tractname = ""
        End Select
        Return tractname
    End Function


    ''' <summary>
    ''' Lists every county of one state as fixed-width text for a pick list, ordered by county code.
    ''' It returns an empty list if the file is missing and Nothing if the query throws.
    ''' </summary>
    Function GetCountiesByState(ByVal state As String) As List(Of String)
        Dim lstCounties As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        ' The command is built outside the Try, but CreateCommand and setting the text do not
        ' touch the database file.
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT County_Code, CountyName, MSA_Code, MSAName from StateCountyMSANames Where State_Code = ? Order By County_Code"
        cd.Parameters.AddWithValue("state_code", state)
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    ' A county with no MSA is shown as "NA" padded to five characters, so its name
                    ' starts in the same column as on rows with a real code. For example, county 7
                    ' with no MSA gives "007  NA     Name", and with MSA 123 it gives "007  00123
                    ' Name,  MSAName".
                    If dr("MSA_Code") = "00000" Then
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & ("NA").PadRight(5, " "c) & "  " & dr("CountyName"))
                    Else
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & dr("MSA_Code").ToString.PadLeft(5, "0"c) & "  " & dr("CountyName") & ",  " & dr("MSAName"))
                    End If
                End While
            Else
                Return lstCounties
            End If
            Return lstCounties
        Catch ex As Exception
            classSubmission.LogError(" GetCountiesByState in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            ' The reader is never closed, so the connection is normally still open here. The State
            ' check skips Close when the file was missing and nothing was opened.
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists the counties of one MSA together with their state. The inner JOIN drops any county row
    ''' whose State_Code has no match in the State table.
    ''' </summary>
    Function GetCountiesByMSA(ByVal msa As String) As List(Of String)
        Dim lstCounties As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT a.County_Code, a.CountyName, a.State_Code, b.Name from StateCountyMSANames a JOIN State b ON (a.State_Code = b.State_Code) Where MSA_Code = ? Order By County_Code"
        cd.Parameters.AddWithValue("msa_code", msa)
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    ' State code "00" is shown as "NA". It is two characters, the same width as a
                    ' padded state code, so the county names stay aligned. For example, county 5
                    ' in state 6 gives "005  06  CountyName,  StateName".
                    If dr("State_Code") = "00" Then
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & ("NA") & "  " & dr("CountyName"))
                    Else
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & dr("State_Code").ToString.PadLeft(2, "0"c) & "  " & dr("CountyName") & ",  " & dr("Name"))
                    End If
                End While
            Else
                Return lstCounties
            End If
            Return lstCounties
        Catch ex As Exception
            classSubmission.LogError(" GetCountiesByMSA in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Same output format as GetCountiesByState, limited to counties that match both the state and
    ''' the MSA.
    ''' </summary>
    Public Function GetCountiesByStateMSA(ByVal state As String, ByVal msa As String) As List(Of String)
        Dim lstCounties As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT County_Code, CountyName, MSA_Code, MSAName from StateCountyMSANames " & _
                         "Where State_Code = ? and MSA_Code = ? Order By County_Code"
        ' The order of these parameters must match the ? order: state, then msa.
        cd.Parameters.AddWithValue("state_code", state)
        cd.Parameters.AddWithValue("msa", msa)
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    If dr("MSA_Code") = "00000" Then
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & ("NA").PadRight(5, " "c) & "  " & dr("CountyName"))
                    Else
                        lstCounties.Add(dr("County_Code").ToString.PadLeft(3, "0"c) & "  " & dr("MSA_Code").ToString.PadLeft(5, "0"c) & "  " & dr("CountyName") & ",  " & dr("MSAName"))
                    End If
                End While
            Else
                Return lstCounties
            End If
            Return lstCounties
        Catch ex As Exception
            classSubmission.LogError(" GetCountiesByStateMSA in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds one "SS - Name" entry per state, for example "06 - Name", ordered by code. The
    ''' separator here is " - ", while GetStateByMSA uses two spaces, so code that splits these
    ''' strings must handle each format.
    ''' </summary>
    Public Function GetAllStates() As List(Of String)
        Dim lstStates As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT State_Code, Name from State Order By State_Code"
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    lstStates.Add(dr("State_Code").ToString.PadLeft(2, "0"c) & " - " & dr("Name"))
                End While
            Else
                Return lstStates
            End If
            Return lstStates
        Catch ex As Exception
            classSubmission.LogError(" GetAllStates in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function


    ''' <summary>
    ''' Lists only the states that contain at least one county of the given MSA, in the same order
    ''' as GetAllStates but joined with two spaces, for example "06  Name".
    ''' </summary>
    Public Function GetStateByMSA(ByVal msa As String) As List(Of String)
        Dim lstStates As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT s.State_Code, s.Name from State s JOIN StateCountyMSANames m ON (s.State_Code = m.State_Code) Where m.MSA_Code = ? Order By s.State_Code"
        cd.Parameters.AddWithValue("msa", msa)
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    lstStates.Add(dr("State_Code").ToString.PadLeft(2, "0"c) & "  " & dr("Name"))
                End While
            Else
                Return lstStates
            End If
            Return lstStates
        Catch ex As Exception
            classSubmission.LogError(" GetStateByMSA in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Lists each distinct MSA as "CCCCC  Name", ordered by code, from the county table rather than
    ''' the MSA table, so only MSAs that have county rows appear.
    ''' </summary>
    Public Function GetAllMSAs() As List(Of String)
        Dim lstMSAs As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT MSA_Code, MSAName from StateCountyMSANames Order By MSA_Code"
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    ' The code is padded before the test, so a stored "0" or "00000" both count as
                    ' no MSA. Such a row becomes a bare "NA" with no name, while code 123 becomes
                    ' "00123  Name".
                    If dr("MSA_Code").ToString.PadLeft(5, "0"c) = "00000" Then
                        lstMSAs.Add("NA")
                    Else
                        lstMSAs.Add(dr("MSA_Code").ToString.PadLeft(5, "0"c) & "  " & dr("MSAName"))
                    End If

                End While
            Else
                Return lstMSAs
            End If
            Return lstMSAs
        Catch ex As Exception
            classSubmission.LogError(" GetAllMSAs in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same formatting as GetAllMSAs, limited to the MSAs that have a county in the given state. A
    ''' state with counties outside any MSA also gets an "NA" entry.
    ''' </summary>
    Public Function GetMSAByState(ByVal state As String) As List(Of String)
        Dim lstMSAs As New List(Of String)
        Dim cns As SqlCeConnection = New SqlCeConnection("Data Source=" + classDESApp.submission.CensusFilename + "; Max Database Size = 4000;")
        Dim cd As SqlCeCommand
        cd = cns.CreateCommand()
        cd.CommandText = "Select DISTINCT MSA_Code, MSAName from StateCountyMSANames Where State_Code = ? Order By MSA_Code"
        cd.Parameters.AddWithValue("state", state)
        Try
            If System.IO.File.Exists(classDESApp.submission.CensusFilename) Then
                cns.Open()
                Dim dr As SqlCeDataReader = cd.ExecuteReader(CommandBehavior.CloseConnection)
                While dr.Read()
                    If dr("MSA_Code").ToString.PadLeft(5, "0"c) = "00000" Then
                        lstMSAs.Add("NA")
                    Else
                        lstMSAs.Add(dr("MSA_Code").ToString.PadLeft(5, "0"c) & "  " & dr("MSAName"))
                    End If
                End While
            Else
                Return lstMSAs
            End If
            Return lstMSAs
        Catch ex As Exception
            classSubmission.LogError(" GetMSAByState in classCensusData failed - " & ex.Message)
            Return Nothing
        Finally
            If cns.State = ConnectionState.Open Then
                cns.Close()
            End If
        End Try
    End Function


End Class

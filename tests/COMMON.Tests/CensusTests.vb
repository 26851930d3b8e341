''' <summary>J6: census lookups (census/census16.sdf for a 2016 submission) and the choice list.</summary>
Public Class CensusTests
    Inherits Workspace

    ''' <summary>
    ''' List methods are called on an instance, while name lookups are shared.
    ''' </summary>
    Private ReadOnly census As New classCensusData

    Public Sub New()
        NewSubmission("0000012345", "2", "2016")
    End Sub

    <Fact>
    Public Sub NameLookups_FindNames_TheNoMSAName_AndEmptyWhenNothingMatches()
        ' A code with no match gives an empty string rather than throwing.
        Assert.True(classCensusData.TestAccess())
        Assert.Equal("NORTHLAND", classCensusData.GetStateName("01"))
        Assert.Equal("", classCensusData.GetStateName("99"))
        Assert.Equal("BIRCH COUNTY", classCensusData.GetCountyName("01", "003"))
        Assert.Equal("ELM COUNTY", classCensusData.GetCountyNameByMSA("10100", "007"))
        Assert.Equal("RIVER CITY", classCensusData.GetMSAName("10100"))
        ' "NA" stands for no MSA and gets the fixed name NON-MSA AREA.
        Assert.Equal("NON-MSA AREA", classCensusData.GetMSAName("NA"))
        ' Joins county name, MSA code and MSA name with semicolons. A county outside any MSA gets
        ' the code 00000.
        Assert.Equal("CEDAR COUNTY;00000;NON-MSA AREA", classCensusData.GetCountyandMSA("01", "005"))
        Assert.Equal("", classCensusData.GetCountyandMSA("01", "999"))
    End Sub

    <Fact>
    Public Sub GetTractName_LabelsEachIncomeCode_AndReadsNAAsNoMSA()
        ' Each tract's income code gets its own label. An unknown tract gives an empty string.
        Assert.Equal("Low Income", classCensusData.GetTractName("10100", "01", "001", "0001.00"))
        Assert.Equal("Moderate Income", classCensusData.GetTractName("10100", "01", "001", "0002.00"))
        Assert.Equal("Middle Income", classCensusData.GetTractName("10100", "01", "003", "0003.00"))
        ' A tract looked up under "NA" is found by state, county and tract.
        Assert.Equal("Upper Income", classCensusData.GetTractName("NA", "01", "005", "0004.00"))
        Assert.Equal("Income Not Available", classCensusData.GetTractName("20200", "02", "001", "0005.00"))
        Assert.Equal("TRACT OK/NO INC. INFO AVAIL.", classCensusData.GetTractName("NA", "03", "009", "0006.00"))
        Assert.Equal("", classCensusData.GetTractName("10100", "01", "001", "9999.99"))
    End Sub

    <Fact>
    Public Sub Lists_KeepTheirFixedWidthForms()
        ' States read "code - name", while MSA and state-by-MSA lists use two spaces and put "NA"
        ' first where it applies.
        Assert.Equal({"01 - NORTHLAND", "02 - SOUTHLAND", "03 - EASTLAND"}, census.GetAllStates())
        Assert.Equal({"01  NORTHLAND", "02  SOUTHLAND"}, census.GetStateByMSA("10100"))
        Assert.Equal({"NA", "10100  RIVER CITY", "20200  LAKE TOWN"}, census.GetAllMSAs())
        Assert.Equal({"NA", "10100  RIVER CITY"}, census.GetMSAByState("01"))
        ' In county lines "NA" plus three spaces fills the five-character MSA column, then two
        ' spaces, then the county. No MSA name follows for such a county.
        Assert.Equal({"001  10100  ALDER COUNTY,  RIVER CITY", "003  10100  BIRCH COUNTY,  RIVER CITY", "005  NA     CEDAR COUNTY"}, census.GetCountiesByState("01"))
        Assert.Equal({"001  01  ALDER COUNTY,  NORTHLAND", "003  01  BIRCH COUNTY,  NORTHLAND", "007  02  ELM COUNTY,  SOUTHLAND"}, census.GetCountiesByMSA("10100"))
        Assert.Equal({"007  10100  ELM COUNTY,  RIVER CITY"}, census.GetCountiesByStateMSA("02", "10100"))
    End Sub

    <Fact>
    Public Sub WithoutTheCensusFile_NamesAndListsAreEmpty()
        ' Removing the census file makes the access test fail, and every lookup and list comes
        ' back empty.
        File.Delete("census/census16.sdf")
        Assert.False(classCensusData.TestAccess())
        Assert.Equal("", classCensusData.GetStateName("01"))
        Assert.Empty(census.GetAllStates())
    End Sub

    ''' <summary>
    ''' Sets the shared locType, shows frmProbLocation for the state and MSA, and captures its list
    ''' and label while it is open. It returns Nothing when the dialog aborted.
    ''' </summary>
    Private Function Choose(type As classCensusData.locationType, state As String, msa As String, ByRef label As String) As String()
        classCensusData.locType = type
        Dim form As New frmProbLocation With {.State = state, .MSA = msa}
        Dim items As String() = Nothing
        Dim shownLabel As String = Nothing
        WhileShown(form, Nothing,
            Sub()
                Dim list As ListBox = Find(form, "lstLocation")
                items = list.Items.Cast(Of String)().ToArray()
                shownLabel = Find(form, "lblSelectedLoc").Text
                ' An empty list has already set Abort, which closes the dialog by itself.
                If form.DialogResult = DialogResult.None Then Click(form, "btnSelect")
            End Sub)
        label = shownLabel
        ' Abort marks an empty list, so the caller can tell an empty choice from one made.
        Return If(form.DialogResult = DialogResult.Abort, Nothing, items)
    End Function

    <Fact>
    Public Sub ChoiceList_NarrowsCountiesByStateAndMSA_FallsBackToTheState_AndAbortsWhenEmpty()
        Dim label As String = Nothing
        ' State 02 and MSA 10100 share only ELM COUNTY, and the label names both.
        Assert.Equal({"007  10100  ELM COUNTY,  RIVER CITY"}, Choose(classCensusData.locationType.County, "02", "10100", label))
        Assert.Equal("Counties in State '02' and MSA/MD '10100'", label)
        ' State 03 has no county in MSA 10100, so the list falls back to all of state 03's
        ' counties and the label drops the MSA.
        Assert.Equal({"009  NA     FIR COUNTY"}, Choose(classCensusData.locationType.County, "03", "10100", label))
        Assert.Equal("Counties in State '03'", label)
        ' With state NA, the list holds every county of MSA 10100, across states 01 and 02.
        Assert.Equal({"001  01  ALDER COUNTY,  NORTHLAND", "003  01  BIRCH COUNTY,  NORTHLAND", "007  02  ELM COUNTY,  SOUTHLAND"}, Choose(classCensusData.locationType.County, "NA", "10100", label))
        Assert.Equal("Counties in MSA/MD '10100'", label)
        ' An MSA list for state 99 is empty, so the dialog aborts and Choose returns Nothing.
        Assert.Null(Choose(classCensusData.locationType.MSA, "99", "", label))
    End Sub
End Class

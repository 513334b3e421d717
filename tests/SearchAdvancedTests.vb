' One test for each job of the Advanced Search page, through the page that run.sh serves, then the paths that they rest on.
Public Class SearchAdvancedTests
    Implements IClassFixture(Of Site)

    ''' <summary>
    ''' Each field is written as name&gt;type and the fields are joined with "|". Browser.Open
    ''' passes this string unchanged as the Datafields query value.
    ''' </summary>
    Private Const Fields As String = "Name>varchar|Balance>decimal|Opened>datetime"
    ''' <summary>
    ''' These are the option texts as Options returns them, joined with "|". The spaces around each
    ''' operator are part of the texts, so the decimal and int tests compare against them exactly.
    ''' </summary>
    Private Const NumericOperators As String = " Equals To | Not Equals To | > | >= | < | <= "

    <Fact>
    Public Sub OpenShowsOneConditionRowForTheFields()
        Dim browser As New Browser()
        Dim html = browser.Open(Fields)
        Assert.Equal("Name|Balance|Opened", browser.Options("uxDataField1"))
        Assert.Equal(" Equals To | Not Equals To | Like | Not like | Contains ", browser.Options("uxCondition1"))
        Assert.Contains(">Add new condition...</a>", html)
        Assert.DoesNotContain("uxDataField2", html)
    End Sub

    <Fact>
    Public Sub AddNewConditionAddsARowJoinedByAndOr()
        Dim browser As New Browser()
        browser.Open(Fields)
        Dim html = browser.Post("__EVENTTARGET", "uxNewCondition")
        Assert.Contains("name=""uxDataField2""", html)
        Assert.Equal("And|Or", browser.Options("uxCon2"))
        ' The And/Or list that joins row 2 has to be rendered before row 2's field list.
        Assert.True(html.IndexOf("name=""uxCon2""") < html.IndexOf("name=""uxDataField2"""), "the And/Or list stands on the first row")
        ' Session gives the criteria, then "|", then the row count. Here no search has run, so the
        ' criteria are empty and the page holds 2 rows.
        Assert.Equal("|2", browser.Session())
    End Sub

    <Fact>
    Public Sub ChangingARowsFieldGivesTheOperatorsOfItsType()
        Dim browser As New Browser()
        browser.Open(Fields)
        browser.Post("__EVENTTARGET", "uxDataField1", "uxDataField1", "Balance")
        Assert.Equal(NumericOperators, browser.Options("uxCondition1"))
    End Sub

    <Fact>
    Public Sub NewSearchStartsAgainWithOneEmptyRow()
        Dim browser As New Browser()
        browser.Open(Fields)
        ' Row 1 gets a value and a second row is added. New Search then has to clear both of them.
        browser.Post("uxfv1", "Smith", "__EVENTTARGET", "uxNewCondition")
        Dim html = browser.Post("__EVENTTARGET", "uxNewSearch")
        ' The rendered input has no value attribute, so the "Smith" typed earlier is gone.
        Assert.Contains("<input type=""text"" name=""uxfv1"" id=""uxfv1"" />", html)
        Assert.DoesNotContain("uxDataField2", html)
        Assert.Equal("|1", browser.Session())
    End Sub

    <Fact>
    Public Sub SearchKeepsTheOperatorChosenOnAnAddedRow()
        Dim browser As New Browser()
        browser.Open("Balance>decimal|Name>varchar")
        ' The second Post builds its form from this response. The " > " chosen here reaches the
        ' search only if the page renders it as selected.
        browser.Post("uxCondition1", " > ", "uxfv1", "5", "__EVENTTARGET", "uxNewCondition")
        browser.Post("uxCondition2", " <= ", "uxfv2", "100", "uxCon2", "Or", "uxSearch", "Search")
        ' Row 2's field list has no selected option, so Post sends its first option, Balance. That
        ' is why both conditions name Balance.
        Assert.Equal(" a.[Balance]  >  5 Or  a.[Balance]  <=  100|", browser.Session())
    End Sub

    <Fact>
    Public Sub IntFieldGetsTheNumericOperatorsAndSearchesForTheNumber()
        Dim browser As New Browser()
        browser.Open("Qty>int")
        Assert.Equal(NumericOperators, browser.Options("uxCondition1"))
        browser.Post("uxCondition1", " >= ", "uxfv1", "7", "uxSearch", "Search")
        Assert.Equal(" a.[Qty]  >=  7|", browser.Session())
    End Sub

    <Fact>
    Public Sub SearchLeavesTheCriteriaAndClosesTheDialog()
        Dim browser As New Browser()
        browser.Open("Balance>decimal|Name>varchar")
        browser.Post("uxCondition1", " >= ", "uxfv1", "100.5", "__EVENTTARGET", "uxNewCondition")
        ' Posting with __EVENTTARGET set to uxDataField2 makes the page re-render row 2 with the
        ' operators for a varchar field. Contains can only be chosen after that.
        browser.Post("uxCon2", "Or", "uxDataField2", "Name", "__EVENTTARGET", "uxDataField2")
        Dim html = browser.Post("uxCondition2", " Contains ", "uxfv2", "O'Brien", "uxSearch", "Search")
        Assert.Contains("CloseFormOK();</script>", html)
        ' Contains becomes Like '%…%', and the apostrophe in O'Brien is doubled inside the quotes.
        Assert.Equal(" a.[Balance]  >=  100.5 Or  a.[Name]   Like '%O''Brien%'|", browser.Session())
    End Sub

    ''' <summary>
    ''' A char value is quoted. Text that is not a number, given to a decimal field, is written as
    ''' NULL.
    ''' </summary>
    <Theory>
    <InlineData("Code>char", "X", " a.[Code]  =  'X'")>
    <InlineData("Balance>decimal", "a lot", " a.[Balance]  =  NULL")>
    Public Sub SearchWritesTheValueAsItsFieldTypeNeeds(datafields As String, value As String, criteria As String)
        Dim browser As New Browser()
        browser.Open(datafields)
        browser.Post("uxfv1", value, "uxSearch", "Search")
        Assert.Equal(criteria & "|", browser.Session())
    End Sub

    <Fact>
    Public Sub SearchWithNoValueNamesTheRowInTheValidationSummary()
        Dim browser As New Browser()
        browser.Open(Fields)
        Dim html = browser.Post("uxSearch", "Search")
        ' No uxfv1 is changed, so row 1's value is posted empty. The pattern allows other
        ' attributes and whitespace before the message.
        Assert.Matches("id=""ValidationSummary1""[^>]*>\s*Data is not entered for row No. 1<", html)
    End Sub
End Class

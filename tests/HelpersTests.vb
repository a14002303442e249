Imports Xunit

Public Class HelpersTests

    <Fact>
    Public Sub SqlTextFilterKeepsOnlyListCharacters()
        Assert.Equal("3, 5,-1", SqlTextFilter.FilterIdList("3, x5;,-1"))
        Assert.Equal("PL.[FileName], Id", SqlTextFilter.FilterColumnList("PL.[FileName], Id;--"))
        Assert.Null(SqlTextFilter.FilterIdList(Nothing))
    End Sub

End Class

Imports Xunit

Public Class FilterTests
    <Fact>
    Public Sub MyFilterFindsKeywordsInAnyCase()
        Dim filter As New check_sql_attack
        Assert.True(filter.myFilter("1; drop table x"))
        Assert.True(filter.myFilter("' OR '1'='1"))
        Assert.True(filter.myFilter("UNION select"))
        Assert.False(filter.myFilter("Li Wei"))
        ' Gordon, word and for all hold or, so keywords must match as whole words, not inside
        ' other words.
        Assert.False(filter.myFilter("a word for Gordon"))
        Assert.False(filter.myFilter(""))
    End Sub
End Class

''' <summary>The rules of RandomPassword.Generate and Password.SpeltOutPassword that the jobs rest on.</summary>
Public Class PasswordRuleTests

    <Fact>
    Public Sub AlphanumericKeepsTheLengthsTheSetsAndTheAlphaRatioAndLeavesOutAmbiguousAndExcluded()
        ' Generation is random, so 200 runs make a rule that holds only by chance unlikely to
        ' pass.
        For n = 1 To 200
            Dim p = RandomPassword.Generate(True, False, 6, 10, True, True, True, True, False, True, "!@#", True, "[]", 0, 0, "", "", 0, "abcXYZ", False, "")
            Assert.InRange(p.Length, 6, 10)
            ' Each set must appear at least once; the letter and digit sets omit look-alikes and
            ' the excluded "abcXYZ".
            For Each chars In {"defghijkmnpqrstuvwxyz", "ABCDEFGHJKLMNPQRSTUVW", "23456789", "!@#", "[]"}
                Assert.True(p.IndexOfAny(chars.ToCharArray()) >= 0, p)
            Next
            Assert.True(p.IndexOfAny("Il1|O0oabcXYZ".ToCharArray()) < 0, p)
            ' Letters are at least half, so ten characters need five or more.
            Assert.True(p.Count(AddressOf Char.IsLetter) * 2 >= p.Length, p)
        Next
    End Sub

    <Fact>
    Public Sub PatternGivesACharacterOfItsKindForEachCharacter()
        ' Each pattern letter yields one character of its kind; "-x" is copied as is.
        Assert.Matches("^[a-z][A-Z][0-9][!@][<>]-x$", RandomPassword.Generate(True, True, 5, 7, True, True, True, True, False, True, "!@", True, "<>", 1, 7, "P", "D", 0, "", True, "lunsb-x"))
    End Sub

    <Fact>
    Public Sub WordPhrasesArePrefixedOrAppendedWithTheirSeparator()
        Dim prefixed = RandomPassword.Generate(True, True, 3, 3, True, False, False, False, False, False, "", False, "", 2, 4, "P", "D", 0, "", False, "").Split("-"c)
        Assert.Equal(3, prefixed.Length)
        ' The word list is read from App_Data beside the test binaries.
        Assert.Subset(New HashSet(Of String)(IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "App_Data", "words.txt"))), New HashSet(Of String)(prefixed.Take(2)))
        Assert.All(prefixed.Take(2), Sub(word) Assert.InRange(word.Length, 1, 4))
        Assert.Matches("^[a-z]{3} [a-z]{1,4} [a-z]{1,4}$", RandomPassword.Generate(True, True, 3, 3, True, False, False, False, False, False, "", False, "", 2, 4, "A", "S", 0, "", False, ""))
        ' With the first flag false, two words are joined with nothing between.
        Assert.Matches("^[a-z]{2,8}$", RandomPassword.Generate(False, True, 3, 3, True, False, False, False, False, False, "", False, "", 2, 4, "P", "N", 0, "", False, ""))
    End Sub

    <Fact>
    Public Sub SpellingNamesEachKindOfCharacter()
        ' Letters become words cased like them; "?" has no name and is kept.
        Assert.Equal("alpha ZULU nine exclamation right-bracket ?", Password.SpeltOutPassword("aZ9!]?"))
    End Sub

End Class

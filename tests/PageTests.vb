''' <summary>
''' Each job of add.aspx, through the site that ./run test starts. The tests of this class share
''' its database and run one at a time; a test that changes a row puts it back.
''' </summary>
Public Class PageTests

    ''' <summary>
    ''' This is the exact line the page appends when it gives up on duplicates; the tests compare
    ''' whole lines against it.
    ''' </summary>
    Private Const TooManyDuplicates As String = "Fewer passwords than requested are listed, as these settings gave too many duplicates"

    Private Shared Function Admin() As Browser
        Return New Browser().Open("add.aspx")
    End Function

    ''' <summary>
    ''' change runs before job, and undo runs in Finally even when job throws, so the shared
    ''' database is restored either way. undo must exactly invert change.
    ''' </summary>
    Private Shared Function WithRow(change As String, undo As String, job As Func(Of Browser)) As Browser
        Browser.Query(change)
        Try
            Return job()
        Finally
            Browser.Query(undo)
        End Try
    End Function

    ''' <summary>
    ''' The first click posts GeneratePattern checked, which switches the page to pattern mode. The
    ''' second then generates with the given Pattern and NoPasswords.
    ''' </summary>
    Private Shared Function Pattern(value As String, count As String) As Browser
        Return Admin().Click("GeneratePattern", "GeneratePattern", "on").Click("GenerateButton", "Pattern", value, "NoPasswords", count)
    End Function

    <Fact>
    Public Sub AdministratorOpensThePageWithTheDefaults()
        Dim fields = Admin().Fields()
        ' Nothing for GeneratePattern means the box is not posted at all, because Fields drops
        ' unchecked boxes.
        Assert.Equal({"15", "5", "7", "!@#$%^&*+/=_-", "[](){}<>", "1", "7", "P", "D", "on", "on", Nothing},
                     Split("NoPasswords MinLength MaxLength SpecialChars BracketChars NumberOfWords MaxWordLength PrefixAppend SeparateWords IncludeAlphaSpecial IncludeWordPhrases GeneratePattern").
                         Select(Function(name) If(fields.ContainsKey(name), fields(name), Nothing)))
    End Sub

    <Fact>
    Public Sub UserWithoutTheRoleIsSentToTheErrorPage()
        ' Browser does not follow redirects, so Location holds the page the server sends this user
        ' to.
        Assert.Equal("/error/nonsecurityadmin.aspx", New Browser("clerk").Open("add.aspx").Location)
    End Sub

    <Fact>
    Public Sub GenerateListsDistinctPasswordsThenTheBannedOnes()
        Dim passwords = Admin().Click("GenerateButton").Passwords()
        ' 15 is the default NoPasswords, and Distinct checks that no password repeats.
        Assert.Equal(15, passwords.Distinct().Count())
        For Each password In passwords
            ' With the defaults, Generate yields one word of up to 7 letters, a dash because
            ' PrefixAppend P puts the phrase first, then 5 to 7 characters.
            Assert.Matches("^[a-z]{1,7}-.{5,7}$", password)
        Next
        ' 'qwerty' has none of l, u, n, s or b, so every draw is 'qwerty'. Distinct folds repeated
        ' lines, and the single expected line shows the banned-word marker in place of the plain
        ' password.
        Assert.Equal({"qwerty ---- Bad Password match against 'qwerty' as set by your Security Administrators"}, Pattern("qwerty", "2").Passwords().Distinct())
    End Sub

    <Fact>
    Public Sub SettingsWithTooFewPasswordsStopRetryingDuplicates()
        ' 'fixed' has no placeholder letter either, so a second distinct password never comes and
        ' only the notice follows the first.
        Assert.Equal({"fixed", TooManyDuplicates}, Pattern("fixed", "2").Passwords())
    End Sub

    <Fact>
    Public Sub ExactMatchingIgnoresTheCaseOfTheBannedEntry()
        ' The row is stored as 'Fixed' while the password is 'fixed', so the match must ignore
        ' case.
        Dim page = WithRow("INSERT INTO [BadPasswords] VALUES ('Fixed')", "DELETE FROM [BadPasswords] WHERE [BadPassword] = 'Fixed'", Function() Pattern("fixed", "1"))
        Assert.StartsWith("fixed ---- Bad Password match against 'fixed' ", page.Passwords().Single())
    End Sub

    <Fact>
    Public Sub SpellFollowsEachPasswordWithItsSpelling()
        Dim lines = Admin().Click("SpellButton").Passwords()
        Assert.Equal(15, lines.Length)
        For Each line In lines
            ' The defaults separate with '-', so a password holds no spaces and the first triple
            ' space divides it from its spelling.
            Dim plain = line.Substring(0, line.IndexOf("   "))
            Assert.Equal(plain & "   " & Password.SpeltOutPassword(plain), line)
        Next
    End Sub

    <Fact>
    Public Sub SaveAddsThePolicyAndReturnsToTheList()
        Dim name = "Policy " & Guid.NewGuid().ToString()
        ' A redirect to default.aspx marks a successful save. IncludeBrackets set to "on" posts
        ' the box as checked.
        Assert.EndsWith("/default.aspx", Admin().Click("SaveButton", "GeneratorName", name, "MinLength", "6", "SeparateWords", "S", "IncludeBrackets", "on").Location)
        Dim row = Browser.Query("SELECT * FROM [PasswordGeneratorPolicies] WHERE [GeneratorName] = '" & name & "'").Rows.Cast(Of DataRow).Single()
        ' MaxLength 7, PrefixAppend P and SpecialChars are defaults carried through unchanged. The
        ' Boolean columns read back as True or False.
        Assert.Equal({"6", "7", "True", "True", "False", "S", "P", "!@#$%^&*+/=_-"},
                     Split("MinLength MaxLength IncludeAlphaSpecial IncludeBrackets GeneratePattern SeparateWords PrefixAppend SpecialChars").Select(Function(column) row(column).ToString()))
    End Sub

    <Fact>
    Public Sub CancelReturnsToTheList()
        Assert.EndsWith("/default.aspx", Admin().Click("CancelButton").Location)
    End Sub

    <Fact>
    Public Sub ModeCheckBoxesEnableAndDisableTheirFields()
        ' Posting IncludeAlphaSpecial as its own target with the value removed mimics unticking
        ' the box and its postback.
        Dim page = Admin().Click("IncludeAlphaSpecial", "IncludeAlphaSpecial", Nothing)
        Assert.Equal({True, True, False}, {page.Disabled("MinLength"), page.Disabled("PG_ExcludeChars"), page.Disabled("Pattern")})
        page.Click("GeneratePattern", "GeneratePattern", "on")
        ' A disabled input is not posted, so in pattern mode Fields lacks IncludeWordPhrases.
        Assert.Equal({True, False, False}, {page.Disabled("IncludeWordPhrases"), page.Fields().ContainsKey("IncludeWordPhrases"), page.Disabled("Pattern")})
        page.Click("GeneratePattern", "GeneratePattern", Nothing)
        Assert.Equal({False, False, True}, {page.Disabled("MinLength"), page.Disabled("IncludeWordPhrases"), page.Disabled("Pattern")})
        page.Click("IncludeWordPhrases", "IncludeWordPhrases", "on").Click("IncludeWordPhrases", "IncludeWordPhrases", Nothing)
        Assert.Equal({True, True}, {page.Disabled("NumberOfWords"), page.Disabled("SeparateWords_0")})
        page.Click("IncludeWordPhrases", "IncludeWordPhrases", "on")
        Assert.Equal({False, False}, {page.Disabled("NumberOfWords"), page.Disabled("SeparateWords_0")})
    End Sub

    <Fact>
    Public Sub WithNoModeEachButtonOnlyAlerts()
        Dim count = "SELECT COUNT(*) FROM [PasswordGeneratorPolicies]"
        Dim saved = Browser.Query(count).Rows(0)(0)
        For Each button In {"GenerateButton", "SpellButton", "SaveButton"}
            Dim page = Admin().Click("IncludeAlphaSpecial", "IncludeAlphaSpecial", Nothing).Click("IncludeWordPhrases", "IncludeWordPhrases", Nothing).Click(button, "GeneratorName", "No mode")
            Assert.Contains("alert(""You must first select at least one of the Alphanumeric, Patterns or Word Phrases options", page.Html)
            ' An empty Location means no redirect, so even Save stayed on the page. The count
            ' compared after the loop confirms that no row was added.
            Assert.Equal("", page.Location)
            Assert.Empty(page.Passwords())
        Next
        Assert.Equal(saved, Browser.Query(count).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub SubstringMatchingFindsTheBannedEntryInsideAPassword()
        ' In 'nqwerty', the 'n' becomes a digit, so the banned 'qwerty' appears only as a
        ' substring. Each Admin() starts a fresh Browser and session, so the session cache picks
        ' up the changed setting.
        Dim page = WithRow("UPDATE [SystemSettings] SET [UseRegExMatchingBadPasswords] = 1", "UPDATE [SystemSettings] SET [UseRegExMatchingBadPasswords] = 0", Function() Pattern("nqwerty", "1"))
        Assert.Matches("^\dqwerty ---- Bad Password match against 'qwerty' ", page.Passwords().Single())
    End Sub

    <Fact>
    Public Sub IndicatorFiveTurnsTheScreeningOff()
        ' With screening off, the repeated 'qwerty' is listed plainly, and the duplicate notice
        ' follows because no second distinct password can come.
        Dim page = WithRow("UPDATE [SystemSettings] SET [BadPasswordStrengthIndicator] = 5", "UPDATE [SystemSettings] SET [BadPasswordStrengthIndicator] = 1", Function() Pattern("qwerty", "2"))
        Assert.Equal({"qwerty", TooManyDuplicates}, page.Passwords())
    End Sub

    <Fact>
    Public Sub PassiveNodeDisablesSave()
        ' PassiveNode is loaded into the session on the first request, which is why the page is
        ' opened inside WithRow, after the change.
        Dim page = WithRow("UPDATE [SystemSettings] SET [PassiveNode] = 1", "UPDATE [SystemSettings] SET [PassiveNode] = 0", AddressOf Admin)
        Dim save = page.Tag("SaveButton")
        Assert.Contains("stLink2_Disabled", save)
        Assert.DoesNotContain("onclick", save)
    End Sub

    <Fact>
    Public Sub MissingPolicyShowsRecordNotFound()
        ' Moving the row off ID 1 leaves QueryPasswordStrengthPolicy with nothing to find, so the
        ' page redirects instead of rendering.
        Dim page = WithRow("UPDATE [PasswordStrengthPolicy] SET [PasswordStrengthPolicyID] = 99", "UPDATE [PasswordStrengthPolicy] SET [PasswordStrengthPolicyID] = 1", AddressOf Admin)
        Assert.Equal("/error/recordnotfound.aspx", page.Location)
        ' The same browser opens the error page, which names the calling page and the method that
        ' found no record.
        Assert.Contains("Page = /add.aspx, Method = QueryPasswordStrengthPolicy", page.Open("error/recordnotfound.aspx").Html)
    End Sub

End Class

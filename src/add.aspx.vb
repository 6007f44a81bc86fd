' Lets a user who passes the security-admin role check define a new password generator. The page
' fills the form with default options, previews passwords made from the current options, and saves
' those options as a named generator. Page_Load runs only on the first request: it checks the
' role, copies strength policy 1 into session and calls PopulateFields for the defaults. The
' Generate and Spell buttons both go through GenerateRandomPasswords, which loads the banned list
' with ReturnBadPasswordsArray and screens each candidate with CheckForBadPasswords before listing
' it. The three CheckedChanged handlers enable or disable the Alphanumeric, Pattern and Word
' Phrase controls to match the chosen mode, and Save passes the same fields on for storage.
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Script.Serialization
Imports Telerik.Web.UI
Imports Passwordstate

''' <summary>
''' IRequiresSessionState makes session state available to this handler, which every event below
''' reads or writes through Session.
''' </summary>
Public Class admin_passwordgenerator_add
    Inherits System.Web.UI.Page
    Implements System.Web.SessionState.IRequiresSessionState

    ''' <summary>
    ''' Server controls of the page. WithEvents lets the Handles clauses further down bind event
    ''' procedures to them by name.
    ''' </summary>
    Protected WithEvents litHead As Global.System.Web.UI.WebControls.Literal
    Protected WithEvents RadCodeBlock As Global.Telerik.Web.UI.RadCodeBlock
    Protected WithEvents Head1 As Global.System.Web.UI.HtmlControls.HtmlHead
    Protected WithEvents RadScriptManager1 As Global.Telerik.Web.UI.RadScriptManager
    Protected WithEvents RadAjaxManager1 As Global.Telerik.Web.UI.RadAjaxManager
    Protected WithEvents Image2 As Global.System.Web.UI.WebControls.Image
    Protected WithEvents RadTabStrip1 As Global.Telerik.Web.UI.RadTabStrip
    Protected WithEvents GeneratorName As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GeneratorDescription As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents PasswordGeneratorDetailsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents NoPasswords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GenerateButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SpellButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents SelectAllButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents RandomPasswords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GeneratePasswordsPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents IncludeAlphaSpecial As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents MinLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents LowerCaseChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents UpperCaseChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents NumberChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents IncludeHigherAlphaRatio As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents IncludeAmbiguousChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents PG_ExcludeChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents IncludeSpecialChars As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents SpecialChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents IncludeBrackets As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents BracketChars As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents GeneratePattern As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents Pattern As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents AlphaSpecPage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents IncludeWordPhrases As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents NumberOfWords As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents MaxWordLength As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents PrefixAppend As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents SeparateWords As Global.System.Web.UI.WebControls.RadioButtonList
    Protected WithEvents WordPhrasePage As Global.Telerik.Web.UI.RadPageView
    Protected WithEvents RadMultiPage1 As Global.Telerik.Web.UI.RadMultiPage
    Protected WithEvents SaveButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents CancelButton As Global.System.Web.UI.WebControls.LinkButton
    Protected WithEvents ButtonDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents MainPanel As Global.Telerik.Web.UI.RadAjaxPanel
    Protected WithEvents NumberPasswords_ExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents NumberPasswords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents AS_MinLength_ExpressionsValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents AS_MaxLength_ExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents AS_MinLength_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents AS_MaxLength_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents WP_NumberWords_RegularExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents WP_MaximumWords_RegularExpressionValidator As Global.System.Web.UI.WebControls.RegularExpressionValidator
    Protected WithEvents WP_NumberWords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents WP_MaximumWords_RequiredFieldValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents RequiredFieldValidator10 As Global.System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    ''' <summary>
    ''' Banned passwords for the current request only. ASP.NET builds a new page instance per
    ''' request, so this list starts empty on every postback and is filled by
    ''' ReturnBadPasswordsArray just before screening.
    ''' </summary>
    Dim badPasswordsArray As New ArrayList()


    ''' <summary>
    ''' Everything here is guarded by IsPostBack, so the defaults and policy load happen once. Later
    ''' postbacks keep the user's edits through view state instead of resetting them.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            Common.QuerySessionStatus(Page.Request.Url.AbsolutePath)
            litHead.Text = Environment.NewLine & Common.ReturnCSSStyling()

            ' Redirect with endResponse True ends the request here, so nothing below runs for
            ' users who fail the role check.
            If Not SecurityAdmin.QueryIfSecurityAdminRole("PS Password Generator Policies") Then
                Response.Redirect("/error/nonsecurityadmin.aspx", True)
            End If

            ' IE gets a fixed CSS height for the preview box, and other browsers get a row count.
            ' Either way the box shows about twenty lines of output.
            If Page.Request.Browser.Browser = "IE" Then
                RandomPasswords.Style("height") = "330px;"
            Else
                RandomPasswords.Rows = 21
            End If

            ' The string "1" is converted to the Integer parameter. This loads the policy with ID
            ' 1 into session before PopulateFields runs, so the strength settings are in place
            ' before any preview is generated.
            QueryPasswordStrengthPolicy("1")
            PopulateFields()

            GeneratorName.Focus()

            ' When the session flag PassiveNode is True, Save is disabled both server side and
            ' client side, and restyled. The user can still preview passwords but cannot store a
            ' generator from this page.
            If Session("PassiveNode") = True Then
                SaveButton.Enabled = False
                SaveButton.OnClientClick = Nothing
                SaveButton.CssClass = "stLink2_Disabled"
            End If
        End If
    End Sub


    ''' <summary>
    ''' Sets the form defaults, then enables or disables each dependent control and validator to
    ''' match those defaults. Disabling a validator also keeps a disabled field from blocking a
    ''' postback.
    ''' </summary>
    Sub PopulateFields()
        ' Defaults: 15 previews, alphanumeric passwords of 5 to 7 characters using lower, upper,
        ' digits and the listed symbols, plus one word phrase of at most 7 letters.
        NoPasswords.Text = "15"
        IncludeAlphaSpecial.Checked = True
        MinLength.Text = "5"
        MaxLength.Text = "7"
        LowerCaseChars.Checked = True
        UpperCaseChars.Checked = True
        NumberChars.Checked = True
        IncludeHigherAlphaRatio.Checked = True
        IncludeAmbiguousChars.Checked = False
        IncludeSpecialChars.Checked = True
        SpecialChars.Text = "!@#$%^&*+/=_-"
        IncludeBrackets.Checked = False
        BracketChars.Text = "[](){}<>"
        GeneratePattern.Checked = False
        Pattern.Text = ""

        IncludeWordPhrases.Checked = True
        NumberOfWords.Text = "1"
        MaxWordLength.Text = "7"
        PrefixAppend.SelectedValue = "P"
        SeparateWords.SelectedValue = "D"

        ' IncludeAlphaSpecial was set to True just above, so only this branch runs with the
        ' current defaults. The Else branch takes effect only if that default changes.
        If IncludeAlphaSpecial.Checked = True Then
            MaxLength.Enabled = True
            MinLength.Enabled = True
            LowerCaseChars.Enabled = True
            UpperCaseChars.Enabled = True
            NumberChars.Enabled = True
            IncludeHigherAlphaRatio.Enabled = True
            IncludeAmbiguousChars.Enabled = True
            IncludeSpecialChars.Enabled = True
            SpecialChars.Enabled = True
            IncludeBrackets.Enabled = True
            BracketChars.Enabled = True
            ' Alphanumeric and Pattern are treated as exclusive, so enabling the alphanumeric
            ' controls clears and locks the pattern box.
            GeneratePattern.Checked = False
            Pattern.Enabled = False

            AS_MinLength_ExpressionsValidator.Enabled = True
            AS_MaxLength_ExpressionValidator.Enabled = True
            AS_MinLength_RequiredFieldValidator.Enabled = True
            AS_MaxLength_RequiredFieldValidator.Enabled = True
        Else
            MaxLength.Enabled = False
            MinLength.Enabled = False
            LowerCaseChars.Enabled = False
            UpperCaseChars.Enabled = False
            NumberChars.Enabled = False
            IncludeHigherAlphaRatio.Enabled = False
            IncludeAmbiguousChars.Enabled = False
            IncludeSpecialChars.Enabled = False
            SpecialChars.Enabled = False
            IncludeBrackets.Enabled = False
            BracketChars.Enabled = False
            Pattern.Enabled = True

            AS_MinLength_ExpressionsValidator.Enabled = False
            AS_MaxLength_ExpressionValidator.Enabled = False
            AS_MinLength_RequiredFieldValidator.Enabled = False
            AS_MaxLength_RequiredFieldValidator.Enabled = False
        End If

        ' As above, the word-phrase default is True, so the Else branch runs only if that default
        ' changes.
        If IncludeWordPhrases.Checked = True Then
            NumberOfWords.Enabled = True
            MaxWordLength.Enabled = True
            PrefixAppend.Enabled = True
            SeparateWords.Enabled = True

            WP_NumberWords_RegularExpressionValidator.Enabled = True
            WP_MaximumWords_RegularExpressionValidator.Enabled = True
            WP_NumberWords_RequiredFieldValidator.Enabled = True
            WP_MaximumWords_RequiredFieldValidator.Enabled = True
        Else
            NumberOfWords.Enabled = False
            MaxWordLength.Enabled = False
            PrefixAppend.Enabled = False
            SeparateWords.Enabled = False

            WP_NumberWords_RegularExpressionValidator.Enabled = False
            WP_MaximumWords_RegularExpressionValidator.Enabled = False
            WP_NumberWords_RequiredFieldValidator.Enabled = False
            WP_MaximumWords_RequiredFieldValidator.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' Looks up one strength policy by ID and copies its columns into session keys of the same
    ''' names. If there are several rows, each one overwrites the previous, so the last row's values
    ''' remain.
    ''' </summary>
    Sub QueryPasswordStrengthPolicy(ByVal PasswordStrengthPolicyID As Integer)
        Dim dt As New DataTable
        Dim ids(0) As String
        ids(0) = PasswordStrengthPolicyID
        dt = PasswordStrengthPolicy.QueryPasswordStrengthPolicy(ids)

        ' No row found: the page and method name are stored in session for the error page.
        ' Redirect with endResponse False lets the rest of Page_Load still run.
        If dt.Rows.Count = 0 Then
            HttpContext.Current.Session("FunctionCall") = "Page = " & Page.Request.Url.AbsolutePath & ", Method = " & Reflection.MethodBase.GetCurrentMethod().Name
            Response.Redirect("/error/recordnotfound.aspx", False)
        Else

            Dim dr As DataRow

            For Each dr In dt.Rows
                Session("MinimumLowerCaseCharacters") = dr("MinimumLowerCaseCharacters")
                Session("MinimumUpperCaseCharacters") = dr("MinimumUpperCaseCharacters")
                Session("MinimumNumericCharacters") = dr("MinimumNumericCharacters")
                Session("MinimumSymbolCharacters") = dr("MinimumSymbolCharacters")
                Session("PreferredPasswordLength") = dr("PreferredPasswordLength")
                Session("RequiresUpperAndLowerCase") = dr("RequiresUpperAndLowerCase")
                Session("CalculationWeightings") = dr("CalculationWeightings")
            Next

        End If

        dt.Dispose()

    End Sub


    ''' <summary>
    ''' Rejects the click when no generation mode is chosen. The Not/And test is true only when all
    ''' three checkboxes are clear.
    ''' </summary>
    Protected Sub GenerateButton_Click(sender As Object, e As EventArgs) Handles GenerateButton.Click
        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
        Else
            ' The plain preview uses a narrower layout (755/757 px) than the spelled preview
            ' (885/887 px), which needs room for the spelled-out text.
            RadMultiPage1.Width = "755"
            RadTabStrip1.Width = "757"
            ButtonDiv.Style("width") = "757px"
            GenerateRandomPasswords(False)
        End If
    End Sub

    ''' <summary>
    ''' Same check as GenerateButton_Click, but the layout is 130 px wider and each password is
    ''' followed by its spelled-out form.
    ''' </summary>
    Protected Sub SpellButton_Click(sender As Object, e As EventArgs) Handles SpellButton.Click
        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
        Else
            RadMultiPage1.Width = "885"
            RadTabStrip1.Width = "887"
            ButtonDiv.Style("width") = "887px"
            GenerateRandomPasswords(True)
        End If
    End Sub

    ''' <summary>
    ''' Fills RandomPasswords with NoPasswords distinct candidates (fewer after 100 duplicates),
    ''' screening them against the banned list unless the session disables that. With
    ''' SpellAsWell, each password is followed by its spelled-out form.
    ''' </summary>
    Sub GenerateRandomPasswords(ByVal SpellAsWell As Boolean)

        ' Counts duplicates across the whole run, not per slot. Once it reaches 100, no further
        ' duplicates are retried.
        Dim PasswordDuplicatedCount As Integer = 0
        Dim badPasswordMessage As String = ""
        Dim strBadPasswordString As String = ""
        Dim strBadPasswordMessage As String = ""
        Dim strPasswordDuplicated As String

        Dim strPassword As String


        ' The preview is rebuilt from scratch on every click, so earlier results are discarded.
        RandomPasswords.Text = ""

        ' When the session indicator is not "5", the banned list is loaded and every candidate is
        ' screened. When it is "5", both the load and the screening are skipped.
        If Session("BadPasswordStrengthIndicator") <> "5" Then
            ReturnBadPasswordsArray()
        End If

        strPassword = ""
        strPasswordDuplicated = ""
        ' Dim with an upper bound of n gives n+1 elements (0..n). The loop fills slots 1..n and
        ' slot 0 stays Nothing. Empty slots never equal a generated string, so they do not affect
        ' the IndexOf duplicate test. For example, NoPasswords "15" gives 16 slots.
        Dim Passwords(CInt(NoPasswords.Text)) As String
        For i = 1 To CInt(NoPasswords.Text)
            ' Every current form value is passed through as shown, including text fields of
            ' controls that are disabled, so the disabled/enabled state alone does not stop those
            ' values reaching the generator.
            strPassword = RandomPassword.Generate(IncludeAlphaSpecial.Checked, _
                                                       IncludeWordPhrases.Checked, _
                                                       MinLength.Text, _
                                                       MaxLength.Text, _
                                                       LowerCaseChars.Checked, _
                                                       UpperCaseChars.Checked, _
                                                       NumberChars.Checked, _
                                                       IncludeHigherAlphaRatio.Checked, _
                                                       IncludeAmbiguousChars.Checked, _
                                                       IncludeSpecialChars.Checked, _
                                                       SpecialChars.Text, _
                                                       IncludeBrackets.Checked, _
                                                       BracketChars.Text, _
                                                       NumberOfWords.Text, _
                                                       MaxWordLength.Text, _
                                                       PrefixAppend.SelectedValue, _
                                                       SeparateWords.SelectedValue, _
                                                       0, _
                                                       PG_ExcludeChars.Text, _
                                                       GeneratePattern.Checked, _
                                                       Pattern.Text)

            If Session("BadPasswordStrengthIndicator") <> "5" Then
                strBadPasswordString = CheckForBadPasswords(strPassword)

                ' A banned candidate is reported with the entry it matched. It is not retried and
                ' the counter is not lowered, so its slot stays empty and fewer passwords are
                ' listed. For example, 15 requested with 2 banned hits gives 13 passwords and 2
                ' message lines.
                If strBadPasswordString <> "" Then
                    badPasswordMessage = "Bad Password match against '" & strBadPasswordString & "' as set by your Security Administrators"
                    strBadPasswordMessage = strBadPasswordMessage & strPassword & " ---- " & badPasswordMessage & vbNewLine
                Else
                    ' The plain password is stored before the spelled form is appended. Duplicates
                    ' are therefore judged on the password alone, not on the displayed line.
                    If Array.IndexOf(Passwords, strPassword) = -1 Then
                        Passwords(i) = strPassword
                        If SpellAsWell Then
                            strPassword = strPassword & "   " & Password.SpeltOutPassword(strPassword)
                        End If
                        RandomPasswords.Text &= strPassword & vbNewLine
                    Else
                        ' Lowering the counter makes Next repeat the same slot. A duplicate is
                        ' therefore retried, until 100 duplicates in all; after that its slot
                        ' is left empty, so settings with too few passwords still end the loop.
                        PasswordDuplicatedCount = PasswordDuplicatedCount + 1
                        If PasswordDuplicatedCount < 100 Then i = i - 1
                    End If
                End If

            Else
                ' Same duplicate handling as the screened branch, used when screening is skipped.
                If Array.IndexOf(Passwords, strPassword) = -1 Then
                    Passwords(i) = strPassword
                    If SpellAsWell Then
                        strPassword = strPassword & "   " & Password.SpeltOutPassword(strPassword)
                    End If
                    RandomPasswords.Text &= strPassword & vbNewLine
                Else
                    PasswordDuplicatedCount = PasswordDuplicatedCount + 1
                    If PasswordDuplicatedCount < 100 Then i = i - 1
                End If

            End If

        Next

        ' After 100 duplicates, some slots were left empty, so a note is added below the list to
        ' explain the shortfall.
        If PasswordDuplicatedCount >= 100 Then strPasswordDuplicated = "Fewer passwords than requested are listed, as these settings gave too many duplicates" & vbNewLine
        If strPasswordDuplicated <> "" Then RandomPasswords.Text &= vbNewLine & strPasswordDuplicated
        ' Banned-match messages come after the duplicate note. Only one blank line separates them
        ' from the password list, because the duplicate note already starts with one.
        If strBadPasswordMessage <> "" Then
            If strPasswordDuplicated <> "" Then
                RandomPasswords.Text &= strBadPasswordMessage
            Else
                RandomPasswords.Text &= vbNewLine & strBadPasswordMessage
            End If
        End If

        Erase Passwords

    End Sub

    ''' <summary>
    ''' Returns the banned entry a candidate matched, or an empty string when it is allowed.
    ''' Lowercasing first makes both modes ignore case.
    ''' </summary>
    Protected Function CheckForBadPasswords(ByVal strPassword As String) As String
        Dim strReturnValue As String = ""

        strPassword = LCase(strPassword)

        ' When the session flag UseRegExMatchingBadPasswords is False, only a whole-password match
        ' counts. For example, "Summer1" against an entry "summer1" is a hit, while "Summer12" is
        ' not.
        If Session("UseRegExMatchingBadPasswords") = False Then
            ' Entries are compared ignoring case, as in the other branch. On a hit, the lowercased
            ' password is returned.
            If badPasswordsArray.Cast(Of String)().Contains(strPassword, StringComparer.OrdinalIgnoreCase) Then
                strReturnValue = strPassword
            End If
        Else
            ' Otherwise any entry found inside the password counts, and the first one found is
            ' returned. The list is sorted longest first, so with entries "password" and "pass",
            ' "MyPassword1" reports "password".
            For Each bp As String In badPasswordsArray
                If strPassword.Contains(LCase(bp)) Then
                    strReturnValue = bp
                    Exit For
                End If
            Next
        End If

        Return strReturnValue

    End Function


    ''' <summary>
    ''' Appends every BadPassword row to badPasswordsArray, longest first. The ordering is what
    ''' makes substring mode in CheckForBadPasswords report the longest matching entry. The Using
    ''' block closes the connection even if a read throws.
    ''' </summary>
    Sub ReturnBadPasswordsArray()
        Dim strConnection As String = ConfigurationManager.ConnectionStrings("PasswordstateConnectionString").ConnectionString
        Using conn As New SqlConnection(strConnection)
            conn.Open()
            Dim sql As String = "SELECT BadPassword FROM [BadPasswords] ORDER BY LEN(BadPassword) DESC"
            Dim cmd As New SqlCommand(sql, conn)
            Dim sdr As SqlDataReader = cmd.ExecuteReader()

            ' When the table is empty, the list stays empty and every candidate passes the check.
            If sdr.HasRows Then
                While sdr.Read()
                    badPasswordsArray.Add(sdr("BadPassword").ToString())
                End While
            End If
        End Using

    End Sub

    ''' <summary>
    ''' Uses the same all-clear mode check as the preview buttons. If it passes, the options are
    ''' stored and the user returns to the list page.
    ''' </summary>
    Protected Sub SaveButton_Click(sender As Object, e As EventArgs) Handles SaveButton.Click
        If Not IncludeAlphaSpecial.Checked And Not IncludeWordPhrases.Checked And Not GeneratePattern.Checked Then
            RadAjaxManager1.Alert("You must first select at least one of the Alphanumeric, Patterns or Word Phrases options before you can continue.")
        Else
            ' The argument order differs from RandomPassword.Generate: both bracket and special
            ' checkboxes come before their two text fields. Keep this order in step with the
            ' method's signature when editing.
            PasswordGenerator.AddPasswordGeneratorOptions(GeneratorName.Text, _
                                                      GeneratorDescription.Text, _
                                                      IncludeAlphaSpecial.Checked, _
                                                      IncludeWordPhrases.Checked, _
                                                      MinLength.Text, _
                                                      MaxLength.Text, _
                                                      LowerCaseChars.Checked, _
                                                      UpperCaseChars.Checked, _
                                                      NumberChars.Checked, _
                                                      IncludeHigherAlphaRatio.Checked, _
                                                      IncludeAmbiguousChars.Checked, _
                                                      IncludeSpecialChars.Checked, _
                                                      IncludeBrackets.Checked, _
                                                      SpecialChars.Text, _
                                                      BracketChars.Text, _
                                                      NumberOfWords.Text, _
                                                      MaxWordLength.Text, _
                                                      PrefixAppend.SelectedValue, _
                                                      SeparateWords.SelectedValue, _
                                                      PG_ExcludeChars.Text, _
                                                      GeneratePattern.Checked, _
                                                      Pattern.Text)

            Response.Redirect("default.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Checking Alphanumeric clears Pattern mode and locks the pattern box, keeping the two modes
    ''' exclusive. Unchecking unlocks the pattern box but leaves GeneratePattern as it was, so the
    ''' user still has to tick it.
    ''' </summary>
    Protected Sub IncludeAlphaSpecial_CheckedChanged(sender As Object, e As EventArgs) Handles IncludeAlphaSpecial.CheckedChanged
        If IncludeAlphaSpecial.Checked = True Then
            MaxLength.Enabled = True
            MinLength.Enabled = True
            LowerCaseChars.Enabled = True
            UpperCaseChars.Enabled = True
            NumberChars.Enabled = True
            IncludeHigherAlphaRatio.Enabled = True
            IncludeAmbiguousChars.Enabled = True
            IncludeSpecialChars.Enabled = True
            SpecialChars.Enabled = True
            IncludeBrackets.Enabled = True
            BracketChars.Enabled = True
            ' Unlike PopulateFields, this handler also toggles the exclude-characters box.
            PG_ExcludeChars.Enabled = True
            GeneratePattern.Checked = False
            Pattern.Enabled = False
        Else
            MaxLength.Enabled = False
            MinLength.Enabled = False
            LowerCaseChars.Enabled = False
            UpperCaseChars.Enabled = False
            NumberChars.Enabled = False
            IncludeHigherAlphaRatio.Enabled = False
            IncludeAmbiguousChars.Enabled = False
            IncludeSpecialChars.Enabled = False
            SpecialChars.Enabled = False
            IncludeBrackets.Enabled = False
            BracketChars.Enabled = False
            PG_ExcludeChars.Enabled = False
            Pattern.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Pattern mode turns off both other modes and locks the Word Phrases checkbox. The three-way
    ''' check in the button handlers then passes on GeneratePattern alone.
    ''' </summary>
    Protected Sub GeneratePattern_CheckedChanged(sender As Object, e As EventArgs) Handles GeneratePattern.CheckedChanged
        If GeneratePattern.Checked = True Then

            MaxLength.Enabled = False
            MinLength.Enabled = False
            LowerCaseChars.Enabled = False
            UpperCaseChars.Enabled = False
            NumberChars.Enabled = False
            IncludeHigherAlphaRatio.Enabled = False
            IncludeAmbiguousChars.Enabled = False
            IncludeSpecialChars.Enabled = False
            PG_ExcludeChars.Enabled = False

            IncludeAlphaSpecial.Checked = False
            Pattern.Enabled = True

            IncludeWordPhrases.Checked = False
            IncludeWordPhrases.Enabled = False
        Else
            MaxLength.Enabled = True
            MinLength.Enabled = True
            LowerCaseChars.Enabled = True
            UpperCaseChars.Enabled = True
            NumberChars.Enabled = True
            IncludeHigherAlphaRatio.Enabled = True
            IncludeAmbiguousChars.Enabled = True
            IncludeSpecialChars.Enabled = True
            SpecialChars.Enabled = True
            IncludeBrackets.Enabled = True
            BracketChars.Enabled = True
            PG_ExcludeChars.Enabled = True
            Pattern.Enabled = False

            IncludeWordPhrases.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' Only the enabled state of the word-phrase fields changes here. Their values stay as entered,
    ''' ready for when the option is ticked again.
    ''' </summary>
    Protected Sub IncludeWordPhrases_CheckedChanged(sender As Object, e As EventArgs) Handles IncludeWordPhrases.CheckedChanged
        If IncludeWordPhrases.Checked = True Then
            NumberOfWords.Enabled = True
            MaxWordLength.Enabled = True
            PrefixAppend.Enabled = True
            SeparateWords.Enabled = True
        Else
            NumberOfWords.Enabled = False
            MaxWordLength.Enabled = False
            PrefixAppend.Enabled = False
            SeparateWords.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Leaves without saving. Nothing entered on this page is stored.
    ''' </summary>
    Protected Sub CancelButton_Click(sender As Object, e As EventArgs) Handles CancelButton.Click
        Response.Redirect("default.aspx")
    End Sub


End Class

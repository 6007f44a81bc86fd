<%@ Page AutoEventWireup="false" Inherits="admin_passwordgenerator_add" %>
<%@ Register Assembly="Telerik.Web.UI" Namespace="Telerik.Web.UI" TagPrefix="telerik" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
<title>Add Password Generator Policy</title>
<telerik:RadCodeBlock ID="RadCodeBlock" runat="server"><asp:Literal ID="litHead" runat="server" /></telerik:RadCodeBlock>
</head>
<body>
<form id="form1" runat="server">
<telerik:RadScriptManager ID="RadScriptManager1" runat="server" />
<telerik:RadAjaxManager ID="RadAjaxManager1" runat="server" />
<h2><asp:Image ID="Image2" runat="server" ImageUrl="~/images/blank.gif" /> Add Password Generator Policy</h2>
<telerik:RadAjaxPanel ID="MainPanel" runat="server">
<telerik:RadTabStrip ID="RadTabStrip1" runat="server" Width="757"><Tabs>
  <telerik:RadTab Text="Details" PageViewID="PasswordGeneratorDetailsPage" />
  <telerik:RadTab Text="Generate" PageViewID="GeneratePasswordsPage" />
  <telerik:RadTab Text="Alphanumerics" PageViewID="AlphaSpecPage" />
  <telerik:RadTab Text="Word Phrases" PageViewID="WordPhrasePage" />
</Tabs></telerik:RadTabStrip>
<telerik:RadMultiPage ID="RadMultiPage1" runat="server" Width="755">
<telerik:RadPageView ID="PasswordGeneratorDetailsPage" runat="server">
  <p>Name <asp:TextBox ID="GeneratorName" runat="server" />
  <asp:RequiredFieldValidator ID="RequiredFieldValidator10" runat="server" ControlToValidate="GeneratorName" ValidationGroup="Save" ErrorMessage="Name is required." /></p>
  <p>Description <asp:TextBox ID="GeneratorDescription" runat="server" /></p>
</telerik:RadPageView>
<telerik:RadPageView ID="GeneratePasswordsPage" runat="server">
  <p>Passwords <asp:TextBox ID="NoPasswords" runat="server" />
  <asp:RequiredFieldValidator ID="NumberPasswords_RequiredFieldValidator" runat="server" ControlToValidate="NoPasswords" Text="*" ErrorMessage="Passwords is required." />
  <asp:RegularExpressionValidator ID="NumberPasswords_ExpressionValidator" runat="server" ControlToValidate="NoPasswords" ValidationExpression="\d+" Text="*" ErrorMessage="Passwords must be a whole number." />
  <asp:LinkButton ID="GenerateButton" runat="server" CssClass="stLink2" Text="Generate" />
  <asp:LinkButton ID="SpellButton" runat="server" CssClass="stLink2" Text="Spell" />
  <asp:LinkButton ID="SelectAllButton" runat="server" CssClass="stLink2" Text="Select All" CausesValidation="false" OnClientClick="document.getElementById('RandomPasswords').select(); return false;" /></p>
  <asp:TextBox ID="RandomPasswords" runat="server" TextMode="MultiLine" Width="740" />
</telerik:RadPageView>
<telerik:RadPageView ID="AlphaSpecPage" runat="server">
  <p><asp:CheckBox ID="IncludeAlphaSpecial" runat="server" AutoPostBack="true" Text="Alphanumeric and special characters" /></p>
  <p>Minimum length <asp:TextBox ID="MinLength" runat="server" />
  <asp:RequiredFieldValidator ID="AS_MinLength_RequiredFieldValidator" runat="server" ControlToValidate="MinLength" Text="*" ErrorMessage="Minimum length is required." />
  <asp:RegularExpressionValidator ID="AS_MinLength_ExpressionsValidator" runat="server" ControlToValidate="MinLength" ValidationExpression="\d+" Text="*" ErrorMessage="Minimum length must be a whole number." /></p>
  <p>Maximum length <asp:TextBox ID="MaxLength" runat="server" />
  <asp:RequiredFieldValidator ID="AS_MaxLength_RequiredFieldValidator" runat="server" ControlToValidate="MaxLength" Text="*" ErrorMessage="Maximum length is required." />
  <asp:RegularExpressionValidator ID="AS_MaxLength_ExpressionValidator" runat="server" ControlToValidate="MaxLength" ValidationExpression="\d+" Text="*" ErrorMessage="Maximum length must be a whole number." /></p>
  <p><asp:CheckBox ID="LowerCaseChars" runat="server" Text="Lowercase" />
  <asp:CheckBox ID="UpperCaseChars" runat="server" Text="Uppercase" />
  <asp:CheckBox ID="NumberChars" runat="server" Text="Numbers" />
  <asp:CheckBox ID="IncludeHigherAlphaRatio" runat="server" Text="Higher alpha ratio" />
  <asp:CheckBox ID="IncludeAmbiguousChars" runat="server" Text="Ambiguous characters" /></p>
  <p>Exclude <asp:TextBox ID="PG_ExcludeChars" runat="server" /></p>
  <p><asp:CheckBox ID="IncludeSpecialChars" runat="server" Text="Special" /> <asp:TextBox ID="SpecialChars" runat="server" /></p>
  <p><asp:CheckBox ID="IncludeBrackets" runat="server" Text="Brackets" /> <asp:TextBox ID="BracketChars" runat="server" /></p>
  <p><asp:CheckBox ID="GeneratePattern" runat="server" AutoPostBack="true" Text="Pattern (l u n s b)" /> <asp:TextBox ID="Pattern" runat="server" /></p>
</telerik:RadPageView>
<telerik:RadPageView ID="WordPhrasePage" runat="server">
  <p><asp:CheckBox ID="IncludeWordPhrases" runat="server" AutoPostBack="true" Text="Word phrases" /></p>
  <p>Words <asp:TextBox ID="NumberOfWords" runat="server" />
  <asp:RequiredFieldValidator ID="WP_NumberWords_RequiredFieldValidator" runat="server" ControlToValidate="NumberOfWords" Text="*" ErrorMessage="Words is required." />
  <asp:RegularExpressionValidator ID="WP_NumberWords_RegularExpressionValidator" runat="server" ControlToValidate="NumberOfWords" ValidationExpression="\d+" Text="*" ErrorMessage="Words must be a whole number." /></p>
  <p>Maximum word length <asp:TextBox ID="MaxWordLength" runat="server" />
  <asp:RequiredFieldValidator ID="WP_MaximumWords_RequiredFieldValidator" runat="server" ControlToValidate="MaxWordLength" Text="*" ErrorMessage="Maximum word length is required." />
  <asp:RegularExpressionValidator ID="WP_MaximumWords_RegularExpressionValidator" runat="server" ControlToValidate="MaxWordLength" ValidationExpression="\d+" Text="*" ErrorMessage="Maximum word length must be a whole number." /></p>
  <asp:RadioButtonList ID="PrefixAppend" runat="server"><asp:ListItem Value="P" Text="Prefix" /><asp:ListItem Value="A" Text="Append" /></asp:RadioButtonList>
  <asp:RadioButtonList ID="SeparateWords" runat="server"><asp:ListItem Value="D" Text="Dash" /><asp:ListItem Value="S" Text="Space" /><asp:ListItem Value="N" Text="None" /></asp:RadioButtonList>
</telerik:RadPageView>
</telerik:RadMultiPage>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<div id="ButtonDiv" runat="server">
  <asp:LinkButton ID="SaveButton" runat="server" CssClass="stLink2" Text="Save" ValidationGroup="Save"
    OnClientClick="if (typeof(Page_ClientValidate) == 'function' &amp;&amp; !Page_ClientValidate('')) return false;" />
  <asp:LinkButton ID="CancelButton" runat="server" CssClass="stLink2" Text="Cancel" CausesValidation="false" />
</div>
</telerik:RadAjaxPanel>
</form>
</body>
</html>

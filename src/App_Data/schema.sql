-- The site's own schema, in T-SQL.
CREATE TABLE [BadPasswords] (
    [BadPassword] NVARCHAR(255) NOT NULL
);

CREATE TABLE [PasswordStrengthPolicy] (
    [PasswordStrengthPolicyID] INT NOT NULL PRIMARY KEY,
    [MinimumLowerCaseCharacters] INT NOT NULL,
    [MinimumUpperCaseCharacters] INT NOT NULL,
    [MinimumNumericCharacters] INT NOT NULL,
    [MinimumSymbolCharacters] INT NOT NULL,
    [PreferredPasswordLength] INT NOT NULL,
    [RequiresUpperAndLowerCase] BIT NOT NULL,
    [CalculationWeightings] NVARCHAR(50) NOT NULL
);
INSERT INTO [PasswordStrengthPolicy] VALUES (1, 1, 1, 1, 1, 12, 1, '25;25;25;25');

-- BadPasswordStrengthIndicator 5 turns the banned-password screening off.
CREATE TABLE [SystemSettings] (
    [PassiveNode] BIT NOT NULL,
    [BadPasswordStrengthIndicator] INT NOT NULL,
    [UseRegExMatchingBadPasswords] BIT NOT NULL
);
INSERT INTO [SystemSettings] VALUES (0, 1, 0);

CREATE TABLE [PasswordGeneratorPolicies] (
    [GeneratorName] NVARCHAR(100) NOT NULL,
    [GeneratorDescription] NVARCHAR(255) NULL,
    [IncludeAlphaSpecial] BIT NOT NULL,
    [IncludeWordPhrases] BIT NOT NULL,
    [MinLength] INT NOT NULL,
    [MaxLength] INT NOT NULL,
    [LowerCaseChars] BIT NOT NULL,
    [UpperCaseChars] BIT NOT NULL,
    [NumberChars] BIT NOT NULL,
    [IncludeHigherAlphaRatio] BIT NOT NULL,
    [IncludeAmbiguousChars] BIT NOT NULL,
    [IncludeSpecialChars] BIT NOT NULL,
    [IncludeBrackets] BIT NOT NULL,
    [SpecialChars] NVARCHAR(50) NULL,
    [BracketChars] NVARCHAR(50) NULL,
    [NumberOfWords] INT NOT NULL,
    [MaxWordLength] INT NOT NULL,
    [PrefixAppend] NCHAR(1) NULL,
    [SeparateWords] NCHAR(1) NULL,
    [ExcludeChars] NVARCHAR(50) NULL,
    [GeneratePattern] BIT NOT NULL,
    [Pattern] NVARCHAR(100) NULL
);

CREATE TABLE [SecurityAdministratorRoles] (
    [UserName] NVARCHAR(100) NOT NULL,
    [RoleName] NVARCHAR(100) NOT NULL
);

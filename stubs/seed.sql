-- The data that a run here starts with: the sign-in stand-in's users and a few banned passwords.
INSERT INTO [SecurityAdministratorRoles] VALUES ('admin', 'PS Password Generator Policies');
INSERT INTO [SecurityAdministratorRoles] VALUES ('clerk', 'PS Auditing');
INSERT INTO [BadPasswords] VALUES ('password');
INSERT INTO [BadPasswords] VALUES ('qwerty');
INSERT INTO [BadPasswords] VALUES ('letmein');
INSERT INTO [BadPasswords] VALUES ('123456');

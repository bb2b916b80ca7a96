CREATE TABLE ADDomains (ADDomainNetBIOS);
CREATE TABLE SystemSettings (SetupStage, HighAvailabilityOption);
INSERT INTO SystemSettings VALUES ('Create Admin Account', 'None');
CREATE TABLE UserAccounts (UserID, FirstName, Surname, EmailAddress);
CREATE TABLE PrivilegedAccountPermissions (UserID);

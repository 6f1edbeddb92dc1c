-- The example's data: a Contacts entity with records, its form templates, and a two-page wizard
-- that creates a contact (a BeforeNext flow on the first page, a finish that saves the record).
CREATE TABLE IF NOT EXISTS Contacts (
  ID BIGINT AUTO_INCREMENT PRIMARY KEY, Name VARCHAR(100) NOT NULL, Email VARCHAR(100), Phone VARCHAR(30), City VARCHAR(60)
);
INSERT IGNORE INTO Contacts (ID, Name, Email, Phone, City) VALUES
  (1, 'Ada Lovelace', 'ada@example.org', '555-0101', 'London'),
  (2, 'Alan Turing', 'alan@example.org', '555-0102', 'Wilmslow'),
  (3, 'Grace Hopper', 'grace@example.org', '555-0103', 'Arlington');

INSERT IGNORE INTO FormTemplates (ID, Name, EntityID) VALUES (1, 'Contact', NULL), (2, 'Contact name', NULL), (3, 'Contact details', NULL),
  (4, 'Contact preview', NULL);
INSERT IGNORE INTO Entities (ID, Name, DisplayName, BaseTable, FormTemplateID) VALUES (100, 'Contacts', 'Contacts', 'Contacts', 1);
UPDATE FormTemplates SET EntityID = 100 WHERE ID IN (1, 2, 3, 4);
INSERT IGNORE INTO EntityFields (ID, EntityID, Name, DisplayName, SQLDataType, IsRequired, Sequence) VALUES
  (1001, 100, 'Name', 'Name', 'nvarchar', 1, 1), (1002, 100, 'Email', 'E-mail', 'nvarchar', 0, 2),
  (1003, 100, 'Phone', 'Phone', 'nvarchar', 0, 3), (1004, 100, 'City', 'City', 'nvarchar', 0, 4);
INSERT IGNORE INTO FormTemplateFields (ID, FormTemplateID, FieldName, Sequence) VALUES
  (1, 1, 'Name', 1), (2, 1, 'Email', 2), (3, 1, 'Phone', 3), (4, 1, 'City', 4),
  (5, 2, 'Name', 1), (6, 2, 'Email', 2), (7, 3, 'Phone', 1), (8, 3, 'City', 2),
  (9, 4, 'Name', 1), (10, 4, 'Email', 2), (11, 4, 'Phone', 3), (12, 4, 'City', 4);

INSERT IGNORE INTO CultureStrings (CultureStringID, CultureID, StringKey, Text) VALUES
  (1, 1033, 'ValueIsRequired', 'is required.'), (2, 1033, 'IsInvalid', 'is invalid.'),
  (3, 1033, 'FieldValidationMsgUI', 'Please correct these fields:\n{0}'), (4, 1033, 'StrZallevia', 'Generic Wizard'),
  (5, 1033, 'RecordAsNotCompleteUI', 'The record is not complete. Close the wizard?'),
  (6, 1033, 'WizardProcessingErrorUI', 'An error occurred while processing this wizard step.');

-- BeforeNext on the first page: SetWizardResult moves to the page whose code the step names.
INSERT IGNORE INTO ProcessFlows (ID, Name) VALUES (1, 'Go to details');
INSERT IGNORE INTO ProcessFlowSteps (ID, ProcessFlowID, Sequence, AssemblyName, ClassName, SuccessResultCodes) VALUES
  (1, 1, 1, 'ZalleviaFrameworkGenericWizard', 'Zallevia.Framework.GenericWizard.SetWizardResult', '4');
INSERT IGNORE INTO ProcessFlowStepProperties (ID, ProcessFlowStepID, Name, ContextProperty, Value) VALUES
  (1, 1, 'WizardPageResult', 'Result', NULL), (2, 1, 'Result', NULL, 'ContinueToSpecifiedPage'),
  (3, 1, 'GoToPageCode', NULL, 'DETAILS');

INSERT IGNORE INTO Wizards (ID, Name, Description, TargetEntity, TargetEntityID, EntityID, AllowModify, ShowFirstStep,
    ShowHelp, ShowStepList, ShowIcon, IsModal, ImageDisplayMode, CancelMode, FinishMode, Width, Height) VALUES
  (1, 'New contact', 'Creates a contact', 'Contacts', 100, 100, 1, 0, 0, 1, 0, 1, 'None', 'CloseForm', 'SaveEntity', 560, 300);
INSERT IGNORE INTO WizardPages (ID, WizardID, Sequence, Code, Name, FormTemplateID) VALUES
  (1, 1, 1, 'NAME', 'Name', 2), (2, 1, 2, 'DETAILS', 'Details', 3);
INSERT IGNORE INTO WizardPageProcessFlows (ID, WizardID, WizardPageID, Sequence, Type, ProcessFlowID) VALUES
  (1, 1, 1, 1, 'BeforeNext', 1);

-- A saved view of the contacts, with its fields.
INSERT IGNORE INTO Views (ID, Name, EntityID, ViewSQL, UserID, IsEntityBaseView, PagingEnabled, PreviewPaneTemplateID) VALUES
  (1, 'All contacts', 100, 'SELECT ID, Name, Email, Phone, City FROM Contacts ORDER BY Name', 'example', 1, 0, 4);
INSERT IGNORE INTO ViewFields (ID, ViewID, FieldName, DisplayName, Entity, SQLDataType, Width, Sequence) VALUES
  (1, 1, 'ID', 'ID', 'Contacts', 'bigint', 40, 0), (2, 1, 'Name', 'Name', 'Contacts', 'nvarchar', 140, 1),
  (3, 1, 'Email', 'E-mail', 'Contacts', 'nvarchar', 160, 2), (4, 1, 'Phone', 'Phone', 'Contacts', 'nvarchar', 90, 3),
  (5, 1, 'City', 'City', 'Contacts', 'nvarchar', 100, 4);

-- The web list's example (001): more contacts, so that the list has pages; a view of them (20) and a prompted one (21);
-- and calls, which keep a contact that has them (Ada Lovelace) from being deleted.
INSERT IGNORE INTO Contacts (ID, Name, Email, Phone, City) SELECT seq, CONCAT('Contact ', seq), CONCAT('contact', seq, '@example.org'),
  CONCAT('555-0', 100 + seq), ELT(1 + seq % 3, 'London', 'Paris', 'Rome') FROM seq_10_to_62;
INSERT IGNORE INTO Views (ID, Name, EntityID, ViewSQL) VALUES
  (20, 'Contacts', 100, 'SELECT ID, Name, Email, Phone, City FROM Contacts ORDER BY ID'),
  (21, 'Contacts in a city', 100, 'SELECT ID, Name, Phone, City FROM Contacts WHERE City = ''<PROMPT DEFAULT={London} TOOLTIP={A city}>City</PROMPT>'' ORDER BY Name');
INSERT IGNORE INTO ViewFields (ID, ViewID, FieldName, DisplayName, SQLDataType, Width, Sequence) VALUES
  (200, 20, 'Name', 'Name', 'nvarchar', 160, 1), (201, 20, 'Email', 'E-mail', 'nvarchar', 200, 2), (202, 20, 'Phone', 'Phone', 'nvarchar', 100, 3),
  (203, 20, 'City', 'City', 'nvarchar', 120, 4), (204, 21, 'Name', 'Name', 'nvarchar', 160, 1), (205, 21, 'Phone', 'Phone', 'nvarchar', 100, 2),
  (206, 21, 'City', 'City', 'nvarchar', 120, 3);
CREATE TABLE IF NOT EXISTS Calls (ID BIGINT AUTO_INCREMENT PRIMARY KEY, ContactID BIGINT NOT NULL, Note VARCHAR(200));
INSERT IGNORE INTO Entities (Name, DisplayName, BaseTable) VALUES ('Calls', 'Calls', 'Calls');
INSERT IGNORE INTO EntityLinks (ID, ParentEntity, ChildEntity, LinkField) VALUES (10, 'Contacts', 'Calls', 'ContactID');
INSERT IGNORE INTO Calls (ID, ContactID, Note) VALUES (10, 1, 'Asked about the engine');

-- The contacts' calls as a view (2), shown under each contact of "All contacts" as its sub-view.
SET @calls = (SELECT ID FROM Entities WHERE Name = 'Calls');
INSERT IGNORE INTO EntityFields (ID, EntityID, Name, SQLDataType, IsRequired, Sequence) VALUES
  (1010, @calls, 'ContactID', 'bigint', 1, 1), (1011, @calls, 'Note', 'nvarchar', 0, 2);
INSERT IGNORE INTO Views (ID, Name, EntityID, ViewSQL, UserID, IsEntityBaseView, PagingEnabled) VALUES
  (2, 'Calls', @calls, 'SELECT ID, ContactID, Note FROM Calls ORDER BY ID', 'example', 1, 0);
INSERT IGNORE INTO ViewFields (ID, ViewID, FieldName, DisplayName, Entity, SQLDataType, Width, Sequence) VALUES
  (6, 2, 'ID', 'ID', 'Calls', 'bigint', 40, 0), (7, 2, 'ContactID', 'Contact', 'Calls', 'bigint', 60, 1),
  (8, 2, 'Note', 'Note', 'Calls', 'nvarchar', 200, 2);
INSERT IGNORE INTO SubViews (ID, ViewID, SubViewID, EntityID, EntityName, Name, ParentLink, ChildLink, IsGenerated, Sequence) VALUES
  (1, 1, 2, @calls, 'Calls', 'Calls', 'ID', 'ContactID', 0, 1);
